/*
 * Runs the note calls of StrategyLogic against a live database: note types with role limits,
 * subjects posted under them, replies, searches, edits, deletes and the removal of expired
 * subjects. A subject needs its note type to exist first. Replies and subject deletes then take
 * the subject id that Post returns. Posters come from Db.User, which sets their role directly in
 * the table.
 */
using System;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class NoteTests
    {
        // The note insert and update calls leave their connection open, as a page's own instance
        // would; every call here takes a new instance, as every page request does.
        static StrategyLogic Logic => new StrategyLogic();

        /// <summary>A note type that users (1) and admins (5) may read, admins alone post and reply.</summary>
        static long NoteType(string name)
        {
            // The new type's id comes back as a string and is trimmed before it is parsed.
            string id = new StrategyLogic().Note_Admin_Insert(new StrategyObject
            {
                Simulator_NoteType = name, Simulator_Min_Role_To_Read = 1, Simulator_Max_Role_To_Read = 5,
                Simulator_Min_Role_To_Post = 5, Simulator_Max_Role_To_Post = 9, Simulator_Min_Role_To_Reply = 5,
                Simulator_Max_Role_To_Reply = 9, Simulator_Max_Photo_In_Reply = 2,
            });
            return long.Parse(id.Trim());
        }

        /// <summary>
        /// Returns the new subject id, or 0 when the poster's role is outside the type's posting
        /// limits. An empty expires posts a subject with no expiry date, which Delete_ExpireSubject
        /// leaves in place.
        /// </summary>
        static int Post(long noteType, long by, string subject, string expires = "") =>
            new StrategyLogic().Note_User_Insert(new StrategyObject
            {
                Simulator_Note_Id = noteType, Simulator_Posted_By = by, Simulator_Subject = subject, expiredate = expires,
                Simulator_Post = "text of " + subject, Simulator_Subject_Active = true,
            });

        [Fact]
        public void NotesArePostedReadRepliedEditedAndDeleted()
        {
            string type = Db.Unique("tips");
            long noteType = NoteType(type);
            Assert.Equal(type, Logic.Select_ByNoteType(noteType).Rows[0]["NoteType"]);
            Logic.Note_Admin_Update(new StrategyObject { Simulator_Note_Id = noteType, Simulator_NoteType = type + "!",
                Simulator_Min_Role_To_Read = 1, Simulator_Max_Role_To_Read = 5, Simulator_Min_Role_To_Post = 5,
                Simulator_Max_Role_To_Post = 9, Simulator_Min_Role_To_Reply = 5, Simulator_Max_Role_To_Reply = 9, Simulator_Max_Photo_In_Reply = 2 });
            Assert.Contains(Logic.Select_NoteDetails().Rows.Cast<DataRow>(), r => (string)r["NoteType"] == type + "!");

            long admin = Db.User("Admin");
            int subject = Post(noteType, admin, "Soft 18 " + type);
            Assert.True(subject > 0);
            // CheckNoteTypeByUser is true once a subject exists under the type, and false again
            // after the last one is deleted.
            Assert.True(Logic.CheckNoteTypeByUser(noteType));
            Assert.Single(Logic.Select_ByNoteType_User(noteType).Rows);
            Assert.Single(Logic.NoteSubjectWiseSearch("Soft 18 " + type).Rows);

            // Posted as "admin", the reply insert returns 1. Its one picture gives an Image_Count
            // of 1 against the limit of 2 set in NoteType.
            Assert.Equal(1, Logic.Note_User_Reply_Insert(new StrategyObject { Simulator_Note_Id = subject, Simulator_Posted_By = admin,
                Note_Command = "agreed", pictute_for_user = "a.png" }, "admin"));
            DataRow reply = Logic.Note_User_Reply_Show(subject).Rows.Cast<DataRow>().Single();
            Assert.Equal("agreed", reply["Command"]);
            Assert.Equal(2, Convert.ToInt32(Logic.getMaximumPhoto_InReply(subject).Rows[0]["Maximum_Photo_InReply"]));
            Assert.Equal(1L, Convert.ToInt64(Logic.calculateImageReply(subject).Rows[0]["Image_Count"]));
            long replyId = Convert.ToInt64(reply["Reply_Id"]);
            Assert.Equal("changed", Logic.UpdateCommand("changed", replyId, new StrategyObject(), "admin").Rows[0]["Command"]);
            Logic.DeleteCommand((int)replyId);
            Assert.Empty(Logic.Note_User_Reply_Show(subject).Rows);

            // Both update paths return 1 and rename the subject, as the searches by the new text
            // confirm.
            var edit = new StrategyObject { Simulator_User_Note_Id = subject, Simulator_Note_Id = noteType, Simulator_Subject = "Soft 19 " + type,
                expiredate = "", Simulator_Expire_Date = "", Simulator_Subject_Active = true };
            Assert.Equal(1, Logic.Note_User_Update(edit));
            Assert.Single(Logic.NoteSubjectWiseSearch("Soft 19 " + type).Rows);
            edit.Simulator_Subject = "Soft 20 " + type;
            Assert.Equal(1, Logic.Update_NoteDetails_By_RoleId_Note_Id(edit));
            Assert.Single(Logic.NoteSubjectWiseSearch("Soft 20 " + type).Rows);

            // Delete_User_note and Delete_Subject_note both take a subject id in
            // Simulator_Note_Id, the second one read from the User_NoteId column.
            // Delete_Admin_note takes the note type id.
            Logic.Delete_User_note(new StrategyObject { Simulator_Note_Id = subject });
            Assert.Empty(Logic.Select_ByNoteType_User(noteType).Rows);
            Assert.False(Logic.CheckNoteTypeByUser(noteType));
            Post(noteType, admin, "again " + type);
            Logic.Delete_Subject_note(new StrategyObject { Simulator_Note_Id = Convert.ToInt64(Logic.Select_ByNoteType_User(noteType).Rows[0]["User_NoteId"]) });
            Assert.Empty(Logic.Select_ByNoteType_User(noteType).Rows);
            Logic.Delete_Admin_note(new StrategyObject { Simulator_Note_Id = noteType });
            Assert.Empty(Logic.Select_ByNoteType(noteType).Rows);
        }

        [Fact]
        public void RoleLimitsGovernWhoPostsReadsAndReplies()
        {
            long noteType = NoteType(Db.Unique("rules"));
            // With read limits 1 to 5 and post and reply limits 5 to 9, the User role can read but
            // not post, so Post returns 0, while Admin posts. SuperAdmin sees neither the type nor
            // the subject.
            long user = Db.User("User"), admin = Db.User("Admin");
            Assert.Equal(0, Post(noteType, user, "not allowed"));
            int subject = Post(noteType, admin, "allowed");

            Assert.Contains(Logic.Select_NoteDetails_RoleId(Db.RoleId("User")).Rows.Cast<DataRow>(), r => Convert.ToInt64(r["Note_Id"]) == noteType);
            Assert.DoesNotContain(Logic.Select_NoteDetails_RoleId(Db.RoleId("SuperAdmin")).Rows.Cast<DataRow>(), r => Convert.ToInt64(r["Note_Id"]) == noteType);
            Assert.Single(Logic.Select_NoteDetails_By_RoleId_Note_Id(Db.RoleId("User"), subject).Rows);
            Assert.Empty(Logic.Select_NoteDetails_By_RoleId_Note_Id(Db.RoleId("SuperAdmin"), subject).Rows);
            Assert.Contains(Logic.Select_NoteDetails_By_RoleId(Db.RoleId("Admin")).Rows.Cast<DataRow>(), r => Convert.ToInt64(r["User_NoteId"]) == subject);

            // A reply attempted as "user" raises no error; it simply never appears under the
            // subject.
            Logic.Note_User_Reply_Insert(new StrategyObject { Simulator_Note_Id = subject, Simulator_Posted_By = user, Note_Command = "me too" }, "user");
            Assert.Empty(Logic.Note_User_Reply_Show(subject).Rows);
        }

        [Fact]
        public void ExpiredSubjectsAreRemoved()
        {
            long noteType = NoteType(Db.Unique("old"));
            long admin = Db.User("Admin");
            // Of the three subjects only the one that expired yesterday is deleted; a date three
            // days ahead and an empty date both survive, listed in posting order.
            Post(noteType, admin, "expired", DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd"));
            Post(noteType, admin, "current", DateTime.Today.AddDays(3).ToString("yyyy-MM-dd"));
            Post(noteType, admin, "forever");
            Assert.Equal(1, Logic.Delete_ExpireSubject());
            Assert.Equal(new[] { "current", "forever" }, Logic.Select_ByNoteType_User(noteType).Rows.Cast<DataRow>().Select(r => (string)r["Subject"]));
            Assert.Contains(Logic.Select_NoteDetails_User().Rows.Cast<DataRow>(), r => (string)r["Subject"] == "forever");
        }
    }
}
