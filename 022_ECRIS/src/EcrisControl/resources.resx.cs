using System;
using ECRIS.Court.BusinessLogic.Misc;

namespace EcrisControl
{
	/// <summary>
	/// Delegate used by event called by controls used to populate grids requiering client array parameters .
	/// </summary>
    public delegate DataFetcher.GridState GridDataEventHandler(object sender, EventArgs e);
	
	/// <summary>
	/// Raised on a row data bound
	/// </summary>
	/// <param name="source">The object generating the event</param>
	/// <param name="dataSource">The datasource instance being currently bound to the source object</param>
    public delegate void OnBindEventHandler(object source, object dataSource);

}
