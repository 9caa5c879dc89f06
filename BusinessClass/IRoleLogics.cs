/*
 * Declares role create, read, update and delete, plus lookups by priority and by simulator, and
 * mapping or unmapping roles against a StrategyObject.
 */
using DataLayer;
using System.Data;
namespace BusinessLayer
{
    interface IRoleLogics
    {
        void Role_Insert(Role obj);
        DataTable Role_Select();
        DataTable Role_Select_ByRoleID(Role obj);
        void Role_UpdateByRoleId(Role obj);
        void Role_DeleteByRoleId(Role obj);

        DataTable Role_Select_ByPriority(Role obj);
        void Role_MapWithSimulator(Role obj, StrategyObject obj1);
        DataTable Role_Select_BySimulator(Role obj, StrategyObject obj1);
        void Role_DeleteBySimulator(StrategyObject obj);
    }
}
