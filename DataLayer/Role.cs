/*
 * Holds a long Role_Id, two String names, an int Priroty and a text Simulator_Id, with no checks.
 */
using System;

namespace DataLayer
{
    public class Role
    {
        public long Role_Id { get; set; }
        public String Role_Name { get; set; }
        public String Role_Desc { get; set; }
        public int Priroty { get; set; }
        public string Simulator_Id { get; set; }
    }
}
