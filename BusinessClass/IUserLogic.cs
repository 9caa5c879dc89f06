/*
 * Declares user create, read, update and delete plus email activation lookup and activation;
 * UserLogic implements it, treating active "1" as active.
 */
using DataLayer;
using System.Data;
namespace BusinessLayer
{
    interface IUserLogic
    {
        void User_Insert(UserObject obj, string active);
        DataTable User_Select();
        DataTable User_SelectByUserID(UserObject obj);
        void User_Update(UserObject obj);
        void User_Delete(UserObject obj);

        DataTable User_ActivateUserMail(UserObject obj);
        void User_ActivateUserByMail(UserObject obj);
    }
}
