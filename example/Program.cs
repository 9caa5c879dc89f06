using System;
using System.Data;
using BusinessLayer;

namespace Example
{
    /// <summary>Uses the library as the site's pages do: lists the roles kept in the database.</summary>
    public static class Program
    {
        public static void Main()
        {
            Console.WriteLine("Roles:");
            foreach (DataRow role in new RoleLogics().Role_Select().Rows)
                Console.WriteLine($"  {role["Role_Name"],-12} priority {role["Priroty"]}");
        }
    }
}
