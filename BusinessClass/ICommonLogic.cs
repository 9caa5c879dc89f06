/*
 * Declares one query that builds a DataTable from a CommonModel.
 */
using DataLayer;
using System.Data;
namespace BusinessLayer
{
    public interface ICommonLogic
    {
        DataTable MenuTop(CommonModel obj);
    }
}
