using System;
using System.Web;
using System.Web.UI;
using System.ComponentModel;
using System.Web.UI.WebControls;
using System.Security.Permissions;


namespace ECRIS.Court.Controls
{
	/// <summary>
	/// A button whose click the page raises only when the user holds the permission of its
	/// ButtonAction (CommonPage checks it before the postback event).
	/// </summary>
    [DefaultProperty("Text"), ToolboxData("<{0}:CourtButton runat=\"server\"></{0}:CourtButton>")]
    [AspNetHostingPermission(SecurityAction.Demand, Level = AspNetHostingPermissionLevel.Minimal)]
    [AspNetHostingPermission(SecurityAction.InheritanceDemand, Level = AspNetHostingPermissionLevel.Minimal)]
    public class CourtButton : Button
    {
		/// <summary>
		/// Unset, the action is Default, which maps to no permission, so the click is refused.
		/// </summary>
		[Category("Behavior"), DefaultValue(ButtonActionType.Default), Bindable(false), Description("The action whose permission is checked before the click is raised.")]
		public virtual ButtonActionType ButtonAction
		{
			get
			{
				object action = ViewState["ButtonAction"];
				return action == null ? ButtonActionType.Default : (ButtonActionType)action;
			}
			set
			{
				ViewState["ButtonAction"] = value;
			}
		}
    }
}
