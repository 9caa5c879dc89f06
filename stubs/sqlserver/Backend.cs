// SQL Server's stand-in (not SQL Server): runs each request on MariaDB through MySqlConnector and
// writes what MariaDB answers back as TDS tokens. Stored-procedure calls become CALLs of the
// MariaDB procedure of the same name; SQL text gets only the rewrites T-SQL needs on MariaDB.
using System.Collections.Concurrent;
using System.Data;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace SqlServerStandIn;

/// <summary>
/// Serves one login on its own unpooled MariaDB connection. A batch or sp_executesql runs as
/// rewritten SQL text. A procedure call is checked against parameters read from information_schema,
/// which are cached by name for the whole process, and is then issued as a CALL. Its OUT values are
/// passed through user variables and read back afterwards. Result sets become metadata, row and
/// DONE tokens in the given TdsWriter, and any failure becomes an ERROR token followed by a DONE
/// that carries the error flag.
/// </summary>
public sealed class Backend : IDisposable
{
    static readonly ConcurrentDictionary<string, List<ProcParam>> Procedures = new(StringComparer.OrdinalIgnoreCase);
    static long transactionIds;

    readonly MySqlConnection db;
    long transaction;

    public string Database { get; }

    public Backend(int port, string user, string password, string database)
    {
        // A login with no database opens BlackJack here, whereas SQL Server would open the login's
        // default database.
        Database = string.IsNullOrEmpty(database) ? "BlackJack" : database;
        var csb = new MySqlConnectionStringBuilder
        {
            Server = "127.0.0.1", Port = (uint)port, UserID = user, Password = password, Database = Database,
            AllowUserVariables = true, ConvertZeroDateTime = true, Pooling = false,
            IgnoreCommandTransaction = true, DefaultCommandTimeout = 0,
        };
        db = new MySqlConnection(csb.ConnectionString);
        db.Open();
    }

    public void Dispose() => db.Dispose();

    public void Reset()
    {
        if (transaction != 0) End(false);
    }

    public long Begin()
    {
        NonQuery("START TRANSACTION");
        return transaction = Interlocked.Increment(ref transactionIds);
    }

    public long End(bool commit)
    {
        NonQuery(commit ? "COMMIT" : "ROLLBACK");
        long id = transaction;
        transaction = 0;
        return id;
    }

    void NonQuery(string sql)
    {
        using var cmd = new MySqlCommand(sql, db);
        cmd.ExecuteNonQuery();
    }

    /// <summary>The rewrites that T-SQL text needs on MariaDB, and no others.</summary>
    public static string Rewrite(string sql)
    {
        sql = Regex.Replace(sql, @"\[?\bdbo\]?\.", "", RegexOptions.IgnoreCase);
        sql = Regex.Replace(sql, @"\[([^\]\r\n]+)\]", "`$1`");
        sql = Regex.Replace(sql, @"\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase);
        // An alias that MariaDB reserves and T-SQL does not is quoted, as T-SQL lets it stand bare.
        sql = Regex.Replace(sql, @"\bAS\s+(RANGE)\b", "AS `$1`", RegexOptions.IgnoreCase);
        // T-SQL lets HAVING name a grouping column that a select alias of the same name hides on
        // MariaDB; MAX of a grouping column is that column's value in its group.
        return Regex.Replace(sql, @"\bHAVING\b[^;]*", having => Regex.Replace(having.Value,
            @"\b([A-Za-z_]\w*)\.([A-Za-z_]\w*)\b(?!\s*\()", "MAX($1.$2)"), RegexOptions.IgnoreCase);
    }

    public void Batch(string sql, TdsWriter w)
    {
        try
        {
            using var cmd = new MySqlCommand(Rewrite(sql), db);
            long affected = WriteResults(cmd, w, 0xFD);
            w.Done(0xFD, 0, affected >= 0 ? affected : null);
        }
        catch (Exception e)
        {
            w.Error(ErrorNumber(e), e.Message);
            w.Done(0xFD, 0x02, null);
        }
    }

    public void ExecuteSql(string sql, List<RpcParam> args, TdsWriter w)
    {
        try
        {
            using var cmd = new MySqlCommand(Rewrite(sql), db);
            foreach (RpcParam a in args) cmd.Parameters.AddWithValue(a.Name, a.Value ?? DBNull.Value);
            long affected = WriteResults(cmd, w, 0xFF);
            w.Byte(0x79); w.Int(0);
            w.Done(0xFE, 0, affected >= 0 ? affected : null);
        }
        catch (Exception e)
        {
            w.Error(ErrorNumber(e), e.Message, "sp_executesql");
            w.Done(0xFE, 0x02, null);
        }
    }

    public void CallProcedure(string name, List<RpcParam> args, TdsWriter w)
    {
        name = Regex.Replace(name.Replace("[", "").Replace("]", ""), @"^dbo\.", "", RegexOptions.IgnoreCase);
        try
        {
            if (!Procedures.TryGetValue(name, out List<ProcParam> declared))
                Procedures[name] = declared = Describe(name)
                    ?? throw new StandInException(2812, $"Could not find stored procedure '{name}'.");
            foreach (RpcParam a in args)
                if (!declared.Any(d => d.Name.Equals(a.Name.TrimStart('@'), StringComparison.OrdinalIgnoreCase)))
                    throw new StandInException(8145, $"{a.Name} is not a parameter for procedure {name}.");

            using var cmd = new MySqlCommand { Connection = db };
            var call = new List<string>();
            var outputs = new List<(ProcParam, RpcParam, string)>();
            var setup = new List<string>();
            for (int i = 0; i < declared.Count; i++)
            {
                ProcParam d = declared[i];
                RpcParam sent = args.FirstOrDefault(a => a.Name.TrimStart('@').Equals(d.Name, StringComparison.OrdinalIgnoreCase));
                // A declared parameter that the caller leaves out is passed as NULL. SQL Server
                // would use the parameter's declared default, or fail with error 201 if it has
                // none.
                string input = "NULL";
                if (sent != null)
                {
                    input = "@_in" + i;
                    cmd.Parameters.AddWithValue(input, sent.Value ?? DBNull.Value);
                }
                if (d.Mode == "IN") { call.Add(input); continue; }
                string variable = "@_out" + i;
                setup.Add($"{variable} = {input}");
                call.Add(variable);
                if (sent != null && sent.Output) outputs.Add((d, sent, variable));
            }
            if (setup.Count > 0)
            {
                cmd.CommandText = "SET " + string.Join(", ", setup);
                cmd.ExecuteNonQuery();
            }
            cmd.CommandText = $"CALL `{name}`({string.Join(", ", call)})";
            long affected = WriteResults(cmd, w, 0xFF);
            // The return status is always 0 here, whereas SQL Server sends the value of the
            // procedure's RETURN.
            w.Byte(0x79); w.Int(0);
            if (outputs.Count > 0)
            {
                using var read = new MySqlCommand("SELECT " + string.Join(", ", outputs.Select(o => o.Item3)), db);
                using var reader = read.ExecuteReader();
                reader.Read();
                for (int i = 0; i < outputs.Count; i++)
                {
                    (ProcParam d, RpcParam sent, _) = outputs[i];
                    w.Byte(0xAC);
                    w.UShort(args.IndexOf(sent));
                    w.BVarChar(sent.Name);
                    w.Byte(0x01);
                    w.Int(0);
                    w.UShort(0x09);
                    w.TypeInfo(d.Kind, d.Scale);
                    w.Value(d.Kind, d.Scale, reader.IsDBNull(i) ? null : reader.GetValue(i));
                }
            }
            w.Done(0xFE, 0, affected >= 0 ? affected : null);
        }
        catch (Exception e)
        {
            w.Error(ErrorNumber(e), e.Message, name);
            w.Done(0xFE, 0x02, null);
        }
    }

    List<ProcParam> Describe(string name)
    {
        using var exists = new MySqlCommand(
            "SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @n AND ROUTINE_TYPE = 'PROCEDURE'", db);
        exists.Parameters.AddWithValue("@n", name);
        if (Convert.ToInt64(exists.ExecuteScalar()) == 0) return null;
        using var cmd = new MySqlCommand(
            "SELECT PARAMETER_NAME, PARAMETER_MODE, DATA_TYPE, NUMERIC_SCALE FROM information_schema.PARAMETERS " +
            "WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @n AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 " +
            "ORDER BY ORDINAL_POSITION", db);
        cmd.Parameters.AddWithValue("@n", name);
        var list = new List<ProcParam>();
        using var r = cmd.ExecuteReader();
        while (r.Read())
        {
            string type = r.GetString(2).ToLowerInvariant();
            list.Add(new ProcParam
            {
                Name = r.GetString(0),
                Mode = r.GetString(1).ToUpperInvariant(),
                Kind = type switch
                {
                    "int" or "smallint" or "mediumint" => SqlKind.Int,
                    "tinyint" => SqlKind.Bit,
                    "bigint" => SqlKind.BigInt,
                    "decimal" => SqlKind.Decimal,
                    "float" or "double" => SqlKind.Float,
                    "datetime" or "date" or "timestamp" => SqlKind.DateTime,
                    "bit" => SqlKind.Bit,
                    _ => SqlKind.Text,
                },
                Scale = r.IsDBNull(3) ? 0 : Convert.ToInt32(r.GetValue(3)),
            });
        }
        return list;
    }

    /// <summary>Writes every result set of the command; returns the rows affected, or -1.</summary>
    static long WriteResults(MySqlCommand cmd, TdsWriter w, byte doneToken)
    {
        using var reader = cmd.ExecuteReader();
        do
        {
            if (reader.FieldCount == 0) continue;
            var kinds = new SqlKind[reader.FieldCount];
            var scales = new int[reader.FieldCount];
            var schema = reader.GetColumnSchema();
            w.Byte(0x81);
            w.UShort(reader.FieldCount);
            for (int i = 0; i < reader.FieldCount; i++)
            {
                kinds[i] = KindOf(reader.GetFieldType(i));
                scales[i] = Math.Min(38, schema[i].NumericScale ?? 0);
                w.Int(0);
                w.UShort(0x01);
                w.TypeInfo(kinds[i], scales[i]);
                w.BVarChar(reader.GetName(i));
            }
            long rows = 0;
            while (reader.Read())
            {
                w.Byte(0xD1);
                for (int i = 0; i < reader.FieldCount; i++)
                    w.Value(kinds[i], scales[i], reader.IsDBNull(i) ? null : reader.GetValue(i));
                rows++;
            }
            w.Done(doneToken, 0x01, rows);
        } while (reader.NextResult());
        return reader.RecordsAffected;
    }

    static SqlKind KindOf(Type t)
    {
        if (t == typeof(int) || t == typeof(short) || t == typeof(sbyte) || t == typeof(byte) || t == typeof(ushort)) return SqlKind.Int;
        if (t == typeof(long) || t == typeof(uint) || t == typeof(ulong)) return SqlKind.BigInt;
        if (t == typeof(bool)) return SqlKind.Bit;
        if (t == typeof(double) || t == typeof(float)) return SqlKind.Float;
        if (t == typeof(decimal)) return SqlKind.Decimal;
        if (t == typeof(DateTime)) return SqlKind.DateTime;
        if (t == typeof(byte[])) return SqlKind.Binary;
        return SqlKind.Text;
    }

    /// <summary>
    /// A MariaDB error raised by SIGNAL gets number 50000, the number SQL Server gives an error
    /// raised with a message text. Other MariaDB errors keep their MariaDB numbers rather than
    /// taking SQL Server's.
    /// </summary>
    public static int ErrorNumber(Exception e) => e switch
    {
        StandInException s => s.Number,
        MySqlException m when m.Number == 1644 => 50000,
        MySqlException m => m.Number,
        _ => 50000,
    };
}

public sealed class ProcParam
{
    public string Name;
    public string Mode;
    public SqlKind Kind;
    public int Scale;
}

public sealed class StandInException : Exception
{
    public int Number { get; }
    public StandInException(int number, string message) : base(message) => Number = number;
}
