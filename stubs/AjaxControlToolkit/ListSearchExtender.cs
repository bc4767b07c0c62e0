// Stand-in for the AjaxControlToolkit's ListSearchExtender (no NuGet version of the toolkit is
// served here). The pages only declare it next to a list; it names the list it extends and adds
// no behaviour of its own on the server.
using System.Web.UI;

namespace AjaxControlToolkit
{
    public class ListSearchExtender : Control
    {
        /// <summary>ID of the list control the search applies to.</summary>
        public string TargetControlID
        {
            get { return (string)ViewState["TargetControlID"] ?? string.Empty; }
            set { ViewState["TargetControlID"] = value; }
        }
    }
}
