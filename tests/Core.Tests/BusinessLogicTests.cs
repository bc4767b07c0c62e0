using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Web.SessionState;
using System.Xml;
using ECRIS.Court.BusinessLogic;
using ECRIS.Court.BusinessLogic.Misc;
using ECRIS.Court.Entities;
using Xunit;

namespace Core.Tests
{
    // What 019/021 compute without a database.
    public class BusinessLogicTests
    {
        static object Private(Type type, string name, object target = null, params object[] args)
        {
            const BindingFlags all = BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
            MethodInfo m = type.GetMethod(name, all);
            return m != null ? m.Invoke(target, args) : type.GetField(name, all).GetValue(target);
        }

        [Fact]
        public void Encryption_RoundTripsWithTheKeyAndHashesAsUpperHex()
        {
            var ec = new EncryptionController();
            byte[] key = new byte[32], other = new byte[32];
            new Random(1).NextBytes(key);
            other[0] = 1;
            byte[] data = Encoding.ASCII.GetBytes("dbobjects");
            byte[] enc = ec.Encrypt(key, data);

            Assert.NotEqual(data, enc);
            Assert.Equal(data, new EncryptionController().Decrypt(key, enc));
            Assert.ThrowsAny<CryptographicException>(() => ec.Decrypt(other, enc));
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", ec.CalculateMD5Hash("abc"));
        }

        static string WriteIntegrityFiles(byte[] key, DateTime updated)
        {
            string dir = Path.Combine(Path.GetTempPath(), "corebl_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var hashes = new DbObjectsHash();
            hashes.Hashes.Rows.Add("Dosar_Modifica", "P", "AB12");
            hashes.Hashes.Rows.Add("v_Dosar", "V", "CD34");
            var xml = new MemoryStream();
            hashes.WriteXml(xml);
            var ec = new EncryptionController();
            File.WriteAllBytes(Path.Combine(dir, "dbobjects.dat"), ec.Encrypt(key, xml.ToArray()));
            string time = XmlConvert.ToString(updated, XmlDateTimeSerializationMode.Local);
            File.WriteAllBytes(Path.Combine(dir, "dbobjupd.dat"), ec.Encrypt(key, Encoding.ASCII.GetBytes(time)));
            return dir;
        }

        [Fact]
        public void SystemController_ReadsTheHashListAndUpdateTimeMadeWithTheSystemKey()
        {
            var updated = new DateTime(2016, 3, 1, 10, 30, 0, DateTimeKind.Local);
            string dir = WriteIntegrityFiles((byte[])Private(typeof(SystemController), "_sysbytes"), updated);
            SystemController.Initialize(dir);

            var loaded = (DbObjectsHash)Private(typeof(SystemController), "_objectsHash");
            Assert.Equal("AB12", loaded.Hashes.FindByObjectNameObjectType("Dosar_Modifica", "P").Hash);
            Assert.Null(loaded.Hashes.FindByObjectNameObjectType("Dosar_Modifica", "V"));
            Assert.False(SystemController.IsDevelopmentEnvironment);
            Assert.Equal(updated, SystemController.LastUpdateTime);
            Directory.Delete(dir, true);
        }

        [Fact]
        public void SystemController_RejectsAHashListMadeWithAnotherKey()
        {
            string dir = WriteIntegrityFiles(new byte[32], DateTime.Now);
            Assert.ThrowsAny<CryptographicException>(() => SystemController.Initialize(dir));
            Directory.Delete(dir, true);
        }

        [Fact]
        public void GridState_SplitsTheQueryIntoItsClauses()
        {
            var gs = new DataFetcher.GridState("cs", "SELECT id, nume FROM v_Dosar d WHERE d.activ = 1 ORDER BY nume", new[] { "id" });

            Assert.Equal("SELECT id, nume", gs.SelectSQL);
            Assert.Equal("FROM v_Dosar d", gs.FromSQL);
            Assert.Equal("WHERE d.activ = 1", gs.WhereSQL);
            Assert.Equal("ORDER BY nume", gs.OrderBySQL);
        }

        static DataTable Keys(int count, params string[] columns)
        {
            var dt = new DataTable();
            foreach (string c in columns) dt.Columns.Add(c, c == "cod" ? typeof(string) : typeof(int));
            for (int i = 0; i < count; i++)
                dt.Rows.Add(columns.Length == 1 ? new object[] { "k'" + i } : new object[] { i, i * 10 });
            return dt;
        }

        [Fact]
        public void DataFetcher_PageQueryTakesExactlyOnePageOfKeys()
        {
            var gs = new DataFetcher.GridState("cs", "SELECT cod, nume FROM t WHERE 1=1 ORDER BY nume", new[] { "cod" });
            gs.PageSize = 3;
            gs.PageIndex = 1;
            gs.SortExpression = "nume DESC";

            string sql = (string)Private(typeof(DataFetcher), "BuildDataFetchSql", null, Keys(8, "cod"), gs);
            Assert.Equal("SELECT cod, nume FROM t  WHERE cod IN ('k''3','k''4','k''5') ORDER BY nume DESC", sql);

            gs.SortExpression = "nume; DROP TABLE t";
            var ex = Assert.Throws<TargetInvocationException>(() => Private(typeof(DataFetcher), "BuildDataFetchSql", null, Keys(8, "cod"), gs));
            Assert.IsType<ArgumentException>(ex.InnerException);

            // A date key is written as a quoted literal that SQL Server reads whatever its language.
            var dates = new DataTable();
            dates.Columns.Add("zi", typeof(DateTime));
            dates.Rows.Add(new DateTime(2024, 3, 5, 10, 20, 30));
            gs = new DataFetcher.GridState("cs", "SELECT zi FROM t WHERE 1=1", new[] { "zi" });
            sql = (string)Private(typeof(DataFetcher), "BuildDataFetchSql", null, dates, gs);
            Assert.Equal("SELECT zi FROM t  WHERE zi IN ('2024-03-05T10:20:30.000')", sql);
        }

        [Fact]
        public void DataFetcher_CompositeKeysJoinOneSelectPerRow()
        {
            var gs = new DataFetcher.GridState("cs", "SELECT a, b FROM t WHERE 1=1", new[] { "a", "b" });
            gs.PageSize = 2;
            gs.PageIndex = 2;

            string sql = (string)Private(typeof(DataFetcher), "BuildDataFetchSql", null, Keys(5, "a", "b"), gs);
            Assert.Equal("(SELECT a, b FROM t WHERE a=4 AND b=40)", sql);
            gs.PageIndex = 0;
            sql = (string)Private(typeof(DataFetcher), "BuildDataFetchSql", null, Keys(5, "a", "b"), gs);
            Assert.Equal("(SELECT a, b FROM t WHERE a=0 AND b=0) UNION ALL (SELECT a, b FROM t WHERE a=1 AND b=10)", sql);
        }

        [Fact]
        public void Document_BuildsTheEcliCode()
        {
            var doc = new Document { RedactorID = 7, Numar = "123/2015", Data = new DateTime(2015, 5, 4) };
            Assert.Equal("ECLI:RO:TBB:2015:007.000123", doc.GetECLICode("TBB"));
            doc.Numar = "45";
            Assert.Equal("ECLI:RO:TBB:2015:007.000045", doc.GetECLICode("TBB"));
            doc.RedactorID = null;
            Assert.Equal("", doc.GetECLICode("TBB"));
        }

        // Permission tables as v_local_* deliver them; user 5 in department 2 has configuration 1.
        static Hashtable Check(string page, string action, bool custom, string department = "2")
        {
            var interfaces = new DataTable();
            interfaces.Columns.Add("id", typeof(int));
            interfaces.Columns.Add("fisiere_asoc");
            interfaces.Columns.Add("admin", typeof(bool));
            interfaces.Rows.Add(10, "dosar_creare.aspx;dosar_info.aspx", false);
            typeof(PermissionController).GetField("LocalInterfaces", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, interfaces);

            var cfg = new DataTable();
            cfg.Columns.Add("id", typeof(int)); cfg.Columns.Add("id_personal"); cfg.Columns.Add("id_departament"); cfg.Columns.Add("model", typeof(bool));
            cfg.Rows.Add(1, "5", "2", custom);
            var groups = new DataTable();
            groups.Columns.Add("id_personal_cfg", typeof(int)); groups.Columns.Add("id_grup");
            groups.Rows.Add(1, "3");
            var groupInterfaces = new DataTable();
            groupInterfaces.Columns.Add("id_grup"); groupInterfaces.Columns.Add("id_interface", typeof(int)); groupInterfaces.Columns.Add("permisiuni");
            groupInterfaces.Rows.Add("3", 10, "CA");
            var personalCustom = new DataTable();
            personalCustom.Columns.Add("id_personal_cfg", typeof(int)); personalCustom.Columns.Add("id_interface", typeof(int)); personalCustom.Columns.Add("permisiuni");
            personalCustom.Rows.Add(1, 10, "M");

            var context = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(new StringWriter()));
            SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("s", new SessionStateItemCollection(),
                new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
            context.Session["LocalPersonalCfg"] = cfg;
            context.Session["LocalPersonalGroups"] = groups;
            context.Session["LocalGroupsInterfaces"] = groupInterfaces;
            context.Session["LocalPersonalCustom"] = personalCustom;
            HttpContext.Current = context;
            try { return PermissionController.CheckPermission(page, action, "5", department); }
            finally { HttpContext.Current = null; }
        }

        [Theory]
        [InlineData("Dosar_Creare.aspx", "A", false, "2", 1, 1)]   // a group of the user allows the action
        [InlineData("dosar_creare.aspx", "S", false, "2", 100, 0)] // no group allows it
        [InlineData("dosar_info.aspx", "M", true, "2", 1, 1)]      // custom permissions allow it
        [InlineData("dosar_info.aspx", "A", true, "2", 200, 0)]    // custom permissions refuse it
        [InlineData("dosar_info.aspx", "A", false, "9", 105, 0)]   // no configuration in that department
        [InlineData("necunoscut.aspx", "C", false, "2", 103, 0)]   // page not in the security model
        public void PermissionController_ChecksThePageActionForTheUser(string page, string action, bool custom, string department, int retVal, int authorised)
        {
            Hashtable result = Check(page, action, custom, department);
            Assert.Equal(retVal, (int)result["RetVal"]);
            Assert.Equal(authorised, (int)result["UserIsAuthorised"]);
        }
    }
}
