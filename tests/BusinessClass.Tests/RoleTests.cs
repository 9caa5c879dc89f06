/*
 * Checks the role calls of RoleLogics against a live database: the whole life of one role, its
 * mapping to a simulator, and how priorities bound which roles are listed.
 */
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class RoleTests
    {
        [Fact]
        public void RolesAreAddedReadChangedMappedAndDeleted()
        {
            var logic = new RoleLogics();
            logic.Role_Insert(new Role { Role_Name = "Tester", Role_Desc = "tries", Priroty = 3 });
            DataRow added = logic.Role_Select().Rows.Cast<DataRow>().Single(r => (string)r["Role_Name"] == "Tester");
            // Role_Insert returns nothing, so the new id is found by name. Role_Id reads back as a
            // long and Priroty as an int.
            long id = (long)added["Role_Id"];

            logic.Role_UpdateByRoleId(new Role { Role_Id = id, Role_Name = "Tester2", Role_Desc = "tries more", Priroty = 4 });
            DataTable one = logic.Role_Select_ByRoleID(new Role { Role_Id = id });
            Assert.Equal("Tester2", one.Rows[0]["Role_Name"]);
            Assert.Equal(4, one.Rows[0]["Priroty"]);
            Assert.Single(logic.Role_Select1((int)id).Rows);

            var simulator = new StrategyObject { Simulator_Id = StrategyTests.NewStrategy(Db.Unique("map")) };
            logic.Role_MapWithSimulator(new Role { Role_Id = id }, simulator);
            // The mapping is read back through the simulator, with an empty Role as first
            // argument.
            Assert.Equal(id, (long)logic.Role_Select_BySimulator(new Role(), simulator).Rows[0]["Role_Id"]);
            logic.Role_DeleteBySimulator(simulator);
            Assert.Empty(logic.Role_Select_BySimulator(new Role(), simulator).Rows);

            logic.Role_DeleteByRoleId(new Role { Role_Id = id });
            Assert.Empty(logic.Role_Select_ByRoleID(new Role { Role_Id = id }).Rows);

            // A role with no name is refused, and the caller is told so.
            Assert.ThrowsAny<System.Data.SqlClient.SqlException>(() => logic.Role_Insert(new Role { Role_Desc = "no name", Priroty = 2 }));
        }

        [Fact]
        public void PrioritiesBoundWhichRolesAreListed()
        {
            var logic = new RoleLogics();
            // The lowest priority held is 1. Listing by priority 5 includes Admin but leaves out
            // SuperAdmin, and an unknown role id gives an empty priority string.
            Assert.Equal(1, logic.GetMinimumPriority().Rows[0]["Priroty"]);
            var names = logic.Role_Select_ByPriority(new Role { Priroty = 5 }).Rows.Cast<DataRow>().Select(r => (string)r["Role_Name"]).ToList();
            Assert.Contains("Admin", names);
            Assert.DoesNotContain("SuperAdmin", names);
            Assert.Equal("", logic.GetPriority(-1));
            // GetPriority hands the connection back, so the same object lists the roles.
            Assert.NotEmpty(logic.Role_Select().Rows);
        }
    }
}
