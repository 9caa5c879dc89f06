/*
 * Runs the business layer's account, login, password, priority, security-question and forum calls
 * against a live database, one scenario per test. Each test registers a user under a name from
 * Db.Unique, so rows left by other tests or runs do not match its lookups. It then reads that
 * user's state back through the same library calls. Register writes through User_Insert and IdOf
 * finds the new id by name, so a test registers before it looks anything up. Read copies a stored
 * user into a UserObject so that an update can send every field back.
 */
using System;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class AccountTests
    {
        /// <summary>
        /// The second argument goes to User_Insert as the activation flag. The default "0" leaves
        /// the user unable to log in until the mail-code step, while "1" lets the user log in at
        /// once. Email, password and mail code are built from the name, so a test can rebuild them
        /// without keeping the object.
        /// </summary>
        static UserObject Register(string name, string active = "0")
        {
            var user = new UserObject
            {
                User_Name = name, Email = name + "@example.org", Password = "pw-" + name,
                First_Name = "Ann", Last_Name = "Lee", MailCode = "code-" + name, City = "Reno",
            };
            new UserLogic().User_Insert(user, active);
            return user;
        }

        /// <summary>
        /// Single throws when no row, or more than one row, carries the name, so a lookup before
        /// Register fails here.
        /// </summary>
        static long IdOf(string name) =>
            Convert.ToInt64(new UserLogic().User_Select().Rows.Cast<DataRow>().Single(r => (string)r["User_Name"] == name)["User_ID"]);

        [Fact]
        public void RegisteredUserLogsInOnlyAfterActivationByMailCode()
        {
            // A wrong mail code leaves the account inactive. Only the code read back by email lets
            // User_Login return a row.
            string name = Db.Unique("reg");
            Register(name);
            var users = new UserLogic();
            Assert.Empty(users.User_Login(new UserObject { User_Name = name, Password = "pw-" + name }).Rows);
            Assert.Contains(users.BindGrid_UserNotActivated().Rows.Cast<DataRow>(), r => (string)r["User_Name"] == name);

            DataTable mail = users.User_ActivateUserMail(new UserObject { Email = name + "@example.org" });
            Assert.Equal("code-" + name, mail.Rows[0]["Mail_Code"]);
            users.User_ActivateUserByMail(new UserObject { Email = name + "@example.org", MailCode = "wrong" });
            Assert.Empty(users.User_Login(new UserObject { User_Name = name, Password = "pw-" + name }).Rows);
            users.User_ActivateUserByMail(new UserObject { Email = name + "@example.org", MailCode = (string)mail.Rows[0]["Mail_Code"] });

            // User_Login fills the object it is given: after success Priroty holds 1 and User_ID
            // the new id, for which GetPriority answers with the string "1".
            var login = new UserObject { User_Name = name, Password = "pw-" + name };
            Assert.Single(users.User_Login(login).Rows);
            Assert.Equal(1, login.Priroty);
            Assert.Equal("1", new RoleLogics().GetPriority(login.User_ID));
        }

        [Fact]
        public void WrongPasswordOrUnknownNameGiveNoUser()
        {
            // A failed login returns no rows and also clears User_Name on the object passed in.
            // Login_UserSelect likewise gives a null UserName for a name never registered.
            string name = Db.Unique("bad");
            Register(name, "1");
            var login = new UserObject { User_Name = name, Password = "nope" };
            Assert.Empty(new UserLogic().User_Login(login).Rows);
            Assert.Null(login.User_Name);
            Assert.Null(new LoginLogic().Login_UserSelect(new LoginObject { UserName = Db.Unique("ghost"), Password = "x" }).UserName);
        }

        [Fact]
        public void PasswordChangeNeedsTheOldOneAndRetiresIt()
        {
            // Login_UserUpdate changes the password only when Password holds the current one.
            // "not-it" leaves "pw-" + name working, the next call retires it for "n2", and
            // Login_Update then moves from "n2" to "n3".
            string name = Db.Unique("pwd");
            Register(name, "1");
            var logins = new LoginLogic();
            logins.Login_UserUpdate(new LoginObject { UserName = name, Password = "not-it", NewPassword = "n1" });
            Assert.Equal(name, logins.Login_UserSelect(new LoginObject { UserName = name, Password = "pw-" + name }).UserName);

            logins.Login_UserUpdate(new LoginObject { UserName = name, Password = "pw-" + name, NewPassword = "n2" });
            Assert.Null(logins.Login_UserSelect(new LoginObject { UserName = name, Password = "pw-" + name }).UserName);
            Assert.Equal(name, logins.Login_UserSelect(new LoginObject { UserName = name, Password = "n2" }).UserName);

            logins.Login_Update(new LoginObject { UserName = name, Password = "n2", NewPassword = "n3" });
            Assert.Equal(name, logins.Login_UserSelect(new LoginObject { UserName = name, Password = "n3" }).UserName);
        }

        [Fact]
        public void OnlyAdministratorsPassTheAdminLogin()
        {
            // Login_Select admits only users in the Admin role: the same credentials give a null
            // UserName until User_Update switches Role_ID.
            string name = Db.Unique("adm");
            Register(name, "1");
            var logins = new LoginLogic();
            Assert.Null(logins.Login_Select(new LoginObject { UserName = name, Password = "pw-" + name }).UserName);

            var users = new UserLogic();
            UserObject user = Read(IdOf(name));
            user.Role_ID = Convert.ToInt64(Db.Scalar("SELECT Role_Id FROM Blackjack_Roles WHERE Role_Name = 'Admin'"));
            users.User_Update(user);
            LoginObject admin = logins.Login_Select(new LoginObject { UserName = name, Password = "pw-" + name });
            Assert.Equal(name, admin.UserName);
            Assert.Equal(IdOf(name), admin.Admin_ID);
            Assert.Equal("5", logins.AdminPriority(new LoginObject()).Priority);
        }

        /// <summary>
        /// Read copies every field, so User_Update writes the others back unchanged. City uses as
        /// string so that a null column becomes null, while the direct casts throw on a database
        /// null.
        /// </summary>
        static UserObject Read(long id)
        {
            DataRow r = new UserLogic().User_SelectByUserID(new UserObject { User_ID = id }).Rows[0];
            return new UserObject
            {
                User_ID = id, Role_ID = Convert.ToInt64(r["Role_Id"]), First_Name = (string)r["First_Name"],
                Last_Name = (string)r["Last_Name"], Email = (string)r["Email"], Password = (string)r["Password"],
                Active = (bool)r["Active"], City = r["City"] as string,
            };
        }

        [Fact]
        public void UsersAreListedEditedAndDeleted()
        {
            string name = Db.Unique("usr");
            Register(name, "1");
            var users = new UserLogic();
            long id = IdOf(name);
            Assert.Contains(users.User_Select_ForDropDown().Rows.Cast<DataRow>(), r => (string)r["User_Name"] == name);
            // GetUserByDate is expected to list the user just registered first, and a new user has
            // no strategies yet.
            Assert.Equal(name, users.GetUserByDate().Rows[0]["User_Name"]);

            UserObject user = Read(id);
            user.City = "Elko";
            users.User_Update(user);
            Assert.Equal("Elko", users.User_SelectByUserID(new UserObject { User_ID = id }).Rows[0]["City"]);
            Assert.Empty(users.GetStrategyByUser(new UserObject { User_ID = id }).Rows);

            // User_DeleteCheck is run on a second user left at the default inactive flag, after
            // which that user is missing from User_Select.
            users.User_Delete(new UserObject { User_ID = id });
            Assert.Empty(users.User_SelectByUserID(new UserObject { User_ID = id }).Rows);
            string other = Db.Unique("chk");
            Register(other);
            users.User_DeleteCheck(new UserObject { User_ID = IdOf(other) });
            Assert.DoesNotContain(users.User_Select().Rows.Cast<DataRow>(), r => (string)r["User_Name"] == other);
        }

        [Fact]
        public void ForgottenPasswordAndSecurityAnswers()
        {
            string name = Db.Unique("fgt");
            Register(name, "1");
            // User_ForgotPassword finds the user by email and returns the password given at
            // registration.
            DataTable found = new UserLogic().User_ForgotPassword(new UserObject { Email = name + "@example.org" });
            Assert.Equal("pw-" + name, found.Rows[0]["Password"]);

            // Questions have no insert call in the library, so this one goes in through plain SQL.
            // Each check_answer method is given the question text and an answer.
            string question = Db.Unique("Which town? ");
            Db.Scalar("INSERT INTO Blackjack_SecurityQA (Question, Answer) VALUES (@p0, @p1)", question, "Reno");
            var qa = new SecurityQuestion();
            Assert.Contains(qa.SelectSecurityQuestion().Rows.Cast<DataRow>(), r => (string)r["Question"] == question);
            Assert.True(qa.check_answer1(question, "Reno"));
            Assert.False(qa.check_answer1(question, "Elko"));
            Assert.True(qa.check_answer2(question, "Reno"));
            Assert.False(qa.check_answer3(question, "Ely"));
            // Each check hands the connection back, so the same object lists the questions again.
            Assert.Contains(qa.SelectSecurityQuestion().Rows.Cast<DataRow>(), r => (string)r["Question"] == question);
        }

        [Fact]
        public void ForumTopicsRepliesAndTheirAdministration()
        {
            string name = Db.Unique("frm");
            Register(name, "1");
            long userId = IdOf(name);
            var users = new UserLogic();
            // User_TopicInsert writes the new topic's id back into Command_Id on the same object,
            // and the replies and admin calls use it.
            var topic = new UserObject { TopicName = "Counting " + name, Post_User_Id = userId };
            users.User_TopicInsert(topic);
            Assert.True(topic.Command_Id > 0);
            Assert.Contains(users.User_ForumTopic().Rows.Cast<DataRow>(), r => (string)r["Topic_Name"] == topic.TopicName);

            users.User_ForumReplies(new UserObject { Command_Id = topic.Command_Id, Post_User_Id = userId, ForumCommand = "first" });
            users.User_ForumReplies(new UserObject { Command_Id = topic.Command_Id, Post_User_Id = userId, ForumCommand = "second" });
            Assert.Equal(new[] { "first", "second" },
                users.User_SelectTopicDetailsById(topic).Rows.Cast<DataRow>().Select(r => (string)r["Command"]));

            var admin = new ForumAdminLogic();
            // The forum admin calls take ids as strings. Deleting the first reply by its Post_Id
            // leaves only "second", and Forum_TopicDelete, given the same object, drops the topic
            // from the list.
            var ids = new ForumAdminObject { Command_Id = topic.Command_Id.ToString() };
            DataTable replies = admin.Forum_TopicRepliesDetails(ids);
            ids.Post_Id = replies.Rows[0]["Post_Id"].ToString();
            admin.Forum_RepliesDelete(ids);
            Assert.Equal("second", admin.Forum_TopicRepliesDetails(ids).Rows.Cast<DataRow>().Single()["Command"]);

            Assert.Contains(admin.Forum_TopicList().Rows.Cast<DataRow>(), r => (string)r["Topic_Name"] == topic.TopicName);
            admin.Forum_TopicDelete(ids);
            Assert.DoesNotContain(admin.Forum_TopicList().Rows.Cast<DataRow>(), r => (string)r["Topic_Name"] == topic.TopicName);
        }
    }
}
