using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using ECRIS.Court.BusinessLogic.Misc;
using ECRIS.Court.Controls;
using EcrisControl;
using Xunit;

namespace Core.Tests
{
    public class ControlsTests
    {
        static DataSet Rows(int count)
        {
            DataSet ds = new DataSet();
            DataTable t = ds.Tables.Add("t");
            t.Columns.Add("id", typeof(int));
            t.Columns.Add("name", typeof(string));
            t.Columns.Add("activ", typeof(bool));
            for (int i = 1; i <= count; i++)
                t.Rows.Add(i, "n" + (i % 3), i < 3);
            return ds;
        }

        static void Post(Control control, string argument)
        {
            ((IPostBackEventHandler)control).RaisePostBackEvent(argument);
        }

        static string PagerText(GridView grid)
        {
            return grid.BottomPagerRow.Cells[0].Controls.OfType<Literal>().Last().Text;
        }

        static string Render(Control control)
        {
            StringWriter sw = new StringWriter();
            control.RenderControl(new HtmlTextWriter(sw));
            return sw.ToString();
        }

        [Fact]
        public void CourtsGridView_AppliesStoredSortToEveryColumnOfATableThatBelongsToADataSet()
        {
            CourtsGridView grid = new CourtsGridView();
            grid.SortExpressionAndDirection = "name,id DESC";
            grid.DataSource = Rows(5).Tables[0];

            DataView view = (DataView)grid.DataSource;
            Assert.Equal("name DESC, id DESC", view.Sort);
            Assert.Equal(new[] { 5, 2, 4, 1, 3 }, view.Cast<DataRowView>().Select(r => (int)r["id"]));
        }

        [Fact]
        public void CourtsGridView_SortingTogglesTheSameColumnAndStartsAnotherAscending()
        {
            CourtsGridView grid = new CourtsGridView();
            grid.Sorting += delegate { };
            Post(grid, "Sort$name");
            Post(grid, "Sort$name");
            Assert.Equal("name DESC", grid.SortExpressionAndDirection);
            Post(grid, "Sort$id");
            Assert.Equal("id ASC", grid.SortExpressionAndDirection);
        }

        [Fact]
        public void CourtsGridView_PageChangeAndPagerRecordCount()
        {
            CourtsGridView grid = new CourtsGridView();
            grid.PageIndexChanging += delegate { };
            Post(grid, "Page$3");
            Assert.Equal(2, grid.PageIndex);

            grid.DataSource = Rows(25);
            grid.DataBind();
            Assert.Equal(5, grid.Rows.Count);
            Assert.Contains("Număr înregistrări: <b>25</b>, afişate: <b>21</b> - <b>25</b>", PagerText(grid));
        }

        [Fact]
        public void NewCourtGridView_ShowsTheFetchedPageAmongAllRows()
        {
            // As GridBinder binds it: page 3 of 95 rows, fetched with one row more than the page.
            NewCourtGridView grid = new NewCourtGridView();
            grid.VirtualItemCount = 95;
            grid.PageIndex = 2;
            grid.DataSource = Rows(11);
            grid.DataBind();

            Assert.Equal(10, grid.Rows.Count);
            Assert.Equal("1", grid.Rows[0].Cells[0].Text);
            Assert.Contains("Număr înregistrări: <b>95</b>, afişate: <b>21</b> - <b>30</b>", PagerText(grid));
        }

        [Fact]
        public void GridBinder_KeepsTheStateInTheSessionAndFollowsPageAndSortChanges()
        {
            HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/", ""), new HttpResponse(new StringWriter()));
            SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, new HttpSessionStateContainer("s", new SessionStateItemCollection(),
                new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
            try
            {
                NewCourtGridView grid = new NewCourtGridView();
                GridBinder binder = new GridBinder(new System.ComponentModel.Container());
                binder.Grid = grid;
                binder.SessionKey = "gb";
                int asked = 0;
                binder.NewGridData += delegate { asked++; return new DataFetcher.GridState("cs", "SELECT id FROM t WHERE 1=1", new[] { "id" }); };

                Post(grid, "Page$3");
                Post(grid, "Sort$name,id");
                Post(grid, "Sort$name,id");

                DataFetcher.GridState state = (DataFetcher.GridState)HttpContext.Current.Session["gb"];
                Assert.Equal(1, asked);
                Assert.Same(state, binder.GridState);
                Assert.Equal(2, state.PageIndex);
                Assert.Equal("name DESC, id DESC", state.SortExpression);
            }
            finally
            {
                HttpContext.Current = null;
            }
        }

        static CourtDropDownListActive ActiveList(bool validate)
        {
            CourtDropDownListActive list = new CourtDropDownListActive();
            list.AddDefaultInactiveOption = true;
            list.ValidateActive = validate;
            list.DataValueField = "id";
            list.DataTextField = "name";
            list.DataActiveField = "activ";
            list.DataSource = Rows(4);
            list.DataBind();
            return list;
        }

        [Fact]
        public void CourtDropDownListActive_AddsNoChoiceAndOldRecordsAndRefusesANewOldChoice()
        {
            CourtDropDownListActive list = ActiveList(true);
            Assert.Equal(new[] { "0", "1", "2", "0", "3", "4" }, list.Items.Cast<ListItem>().Select(i => i.Value));
            string html = Render(list);
            Assert.Contains("<option value=\"3\" class=\"optiuneInactiva\">", html);
            Assert.Contains("<option value=\"2\">", html);
            Assert.Contains("alert(", html);
            Assert.DoesNotContain("alert(", Render(ActiveList(false)));
        }

        [Fact]
        public void ListBoxExt_ReadsAndSetsValuesBetweenPipes()
        {
            ListBoxExt list = new ListBoxExt();
            foreach (string v in new[] { "1", "2", "12" })
                list.Items.Add(v);

            list.SelectedValues = "|12|2|";
            Assert.Equal("|2|12|", list.SelectedValues);
            Assert.True(list.HasValues);
            list.SelectedValues = "|0|";
            Assert.Equal("", list.SelectedValues);
            Assert.False(list.HasValues);
        }

        [Fact]
        public void CourtButton_WithoutActionAsksForNoPermissionAndOldActionNumbersStay()
        {
            // CommonPage maps Default to no permission letter, so an unset button is refused.
            Assert.Equal(ButtonActionType.Default, new CourtButton().ButtonAction);
            Assert.Equal(8, (int)ButtonActionType.Default);
        }

        /// <summary>
        /// The servers started; stopped once their clients have read the replies (under Mono,
        /// stopping one while its reply is still going out writes a second, empty response after
        /// it, which the client reads as part of the body).
        /// </summary>
        static readonly System.Collections.Generic.List<HttpListener> listeners = new System.Collections.Generic.List<HttpListener>();

        /// <summary>
        /// Answers one SOAP call on 127.0.0.1 with the given body and returns what was posted.
        /// </summary>
        static Task<string> Serve(string body, out string url)
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/svc/";
            probe.Stop();
            HttpListener listener = new HttpListener();
            listeners.Add(listener);
            listener.Prefixes.Add(url);
            listener.Start();
            return Task.Run(() =>
            {
                HttpListenerContext ctx = listener.GetContext();
                string posted = ctx.Request.Headers["SOAPAction"] + new StreamReader(ctx.Request.InputStream).ReadToEnd();
                byte[] reply = Encoding.UTF8.GetBytes("<?xml version=\"1.0\"?><s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body>" + body + "</s:Body></s:Envelope>");
                ctx.Response.ContentType = "text/xml; charset=utf-8";
                ctx.Response.ContentLength64 = reply.Length;
                ctx.Response.OutputStream.Write(reply, 0, reply.Length);
                ctx.Response.Close();
                return posted;
            });
        }

        [Fact]
        public void SoapProxies_SendTheRequestElementAndReadTheReply()
        {
            string url;
            Task<string> posted = Serve("<r:Raspuns xmlns:r=\"http://SIMO.Schemas.Common.Raspuns\"><Admis><DataPrimire>2024-05-06T10:30:00</DataPrimire></Admis></r:Raspuns>", out url);
            SIMOConfirmareVizualizareDovezi.BizTalkServiceInstance confirm = new SIMOConfirmareVizualizareDovezi.BizTalkServiceInstance();
            confirm.Url = url;
            SIMOConfirmareVizualizareDovezi.Raspuns answer = confirm.ConfirmareaVizualizariiDovezilorOperation(new SIMOConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor
            {
                NumarDovada = "D7", DataDovada = new DateTime(2024, 5, 2), DataPrimirii = new DateTime(2024, 5, 3, 9, 0, 0), NumePersoana = "Pop", PrenumePersoana = "Ana"
            });
            Assert.Equal(new DateTime(2024, 5, 6, 10, 30, 0), answer.Admis.DataPrimire);
            Assert.Null(answer.Respins);
            Assert.StartsWith("\"ConfirmareaVizualizariiDovezilorOperation\"", posted.Result);
            Assert.Contains("<ConfirmareaVizualizariiDovezilor xmlns=\"http://SIMO.Schemas.ConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor\">", posted.Result);
            Assert.Contains("<NumarDovada xmlns=\"\">D7</NumarDovada><DataDovada xmlns=\"\">2024-05-02</DataDovada>", posted.Result);

            posted = Serve("<ns2:verificaDebitorResponse xmlns:ns2=\"http://verificaredebitor.ws.portal.ixridex.romsys.ro/\"><ResDebitor>"
                + "<detaliiDebitor><cui>123</cui><numarInmatriculare>J1</numarInmatriculare><denumire>Alfa SRL</denumire></detaliiDebitor>"
                + "<detaliiDebitor><cui>456</cui><denumire>Beta SA</denumire></detaliiDebitor></ResDebitor></ns2:verificaDebitorResponse>", out url);
            SIMOSearchCompany.VerificareDebitorWebServiceImplService search = new SIMOSearchCompany.VerificareDebitorWebServiceImplService();
            search.Url = url;
            SIMOSearchCompany.ResDebitor found = search.verificaDebitor(new SIMOSearchCompany.ReqDebitor { denumire = "Alfa" });
            Assert.Equal(new[] { "Alfa SRL", "Beta SA" }, found.detaliiDebitor.Select(d => d.denumire));
            Assert.Equal("J1", found.detaliiDebitor[0].numarInmatriculare);
            Assert.Contains("<ReqDebitor xmlns=\"\"><denumire>Alfa</denumire></ReqDebitor>", posted.Result);
            foreach (HttpListener listener in listeners) listener.Stop();
            listeners.Clear();
        }
    }
}
