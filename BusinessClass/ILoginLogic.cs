/*
 * Declares a single login lookup that maps one LoginObject to another.
 */
using DataLayer;
namespace BusinessLayer
{
    interface ILoginLogic
    {
        LoginObject Login_Select(LoginObject obj);
    }
}
