using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using ECRIS.Court.BusinessLogic;
using ECRIS.Court.DAL;
using Microsoft.ApplicationBlocks.Data;
using Xunit;
using Kiosk = ECRIS.Court.BusinessLogic.InfoKiosk.MasterConfigController;

// The tests share one AppDomain's configuration (see DatabaseTests()), so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Core.Tests
{
    // 019/020 against the databases of database/, served by the SQL Server stand-in
    // (stubs/sqlserver/db.sh start must have run).
    public class DatabaseTests
    {
        // Reaches SqlClientBase's procedure calls, transaction connection and error text.
        class Dal : SqlClientBase
        {
            public string Cs => ConnectionString;
            public SqlConnection Conn => Connection;
            public int Proc(string name, params SqlParameter[] p) => ExecuteProcedure(name, p);
            public int Proc(SqlTransaction t, string name, params SqlParameter[] p) => ExecuteProcedure(t, name, p);
            public string Errors(SqlException e) => CustomErrors(e.Errors);
        }

        public DatabaseTests()
        {
            // Mono's System.Web, once other tests have used it, answers ConfigurationManager from a
            // web configuration that lacks this assembly's config file: put the client one back.
            if (ConfigurationManager.ConnectionStrings["ConnectionString"] == null)
                typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null,
                    Activator.CreateInstance(typeof(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), true));
        }

        [Fact]
        public void MasterConfig_IsReadFromTheDatabaseCache()
        {
            MasterConfigController.Initialize();
            var mc = new MasterConfigController();
            Assert.Equal(0, mc.GetParameters("este_instalare_CYLALIA").Valoare_int);
            Assert.Equal("int", mc.GetParameters("este_instalare_CYLALIA").Tip_valoare);
            Assert.Null(mc.GetParameters("nu_exista").Valoare_int);
        }

        [Fact]
        public void KioskParameter_IsSavedReadChangedAndDeleted()
        {
            Kiosk.SaveParameter(null, "test_param", "Titlu", "Descriere");
            DataRow row = Kiosk.GetParameters().Tables["Parameters"].Rows.Cast<DataRow>().Single(r => (string)r["nume_parametru"] == "test_param");
            int id = (int)row["id_parametru"];

            Kiosk.SaveParameter(id, "test_param", "Alt titlu", "Descriere");
            Assert.Equal("Alt titlu", Kiosk.GetParameter(id).Tables["Parameters"].Rows[0]["titlu"]);

            Kiosk.DeleteParameter(id);
            Assert.Equal(0, Kiosk.GetParameter(id).Tables["Parameters"].Rows.Count);
        }

        [Fact]
        public void Procedure_ReturnsValueAndOutputAndRaisesErrors()
        {
            var dal = new Dal();
            SqlHelper.ExecuteNonQuery(dal.Cs, CommandType.Text, "IF OBJECT_ID('dbo.test_Dublu') IS NOT NULL DROP PROCEDURE dbo.test_Dublu");
            SqlHelper.ExecuteNonQuery(dal.Cs, CommandType.Text, @"CREATE PROCEDURE dbo.test_Dublu @a int, @b int OUTPUT AS
                IF @a < 0 BEGIN RAISERROR('valoare negativa %d', 16, 1, @a) RETURN -1 END
                SET @b = @a * 2
                RETURN 7");
            var b = new SqlParameter("@b", SqlDbType.Int) { Direction = ParameterDirection.Output };

            Assert.Equal(7, dal.Proc("test_Dublu", new SqlParameter("@a", 21), b));
            Assert.Equal(42, b.Value);

            var e = Assert.Throws<SqlException>(() => dal.Proc("test_Dublu", new SqlParameter("@a", -3), b));
            Assert.Equal(50000, e.Number);
            Assert.Equal("EROARE LA PROCESAREA DATELOR, valoare negativa -3", dal.Errors(e));
        }

        [Fact]
        public void Transaction_RolledBack_LeavesNoRow()
        {
            var dal = new Dal();
            dal.Conn.Open();
            SqlTransaction t = dal.Conn.BeginTransaction("TestTransaction");
            int rc = dal.Proc(t, "Master_Config_Adauga", new SqlParameter("@nume_parametru", "test_tranzactie"),
                new SqlParameter("@tip_valoare", "int"), new SqlParameter("@valoare_int", 5));
            Assert.Equal(0, rc);
            Assert.Equal(5, SqlHelper.ExecuteScalar(t, CommandType.Text, "SELECT valoare_int FROM v_Master_Config WHERE nume_parametru = 'test_tranzactie'"));
            t.Rollback();
            dal.Conn.Close();

            Assert.Null(SqlHelper.ExecuteScalar(dal.Cs, CommandType.Text, "SELECT valoare_int FROM v_Master_Config WHERE nume_parametru = 'test_tranzactie'"));
        }
    }
}
