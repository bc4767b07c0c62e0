/*
 * Extends the standard TextBox with a numeric type and an error message, both kept in ViewState so
 * they survive postbacks. The typed value properties convert Text to nullable short, long or
 * decimal, and back again. At pre-render, the control adds an onbeforedeactivate attribute that
 * calls a client-side validation function chosen by ControlType. The ClientID and the message are
 * passed to that function as string literals.
 */
using System;
using System.Web;
using System.Web.UI;
using System.ComponentModel;
using System.Web.UI.WebControls;
using System.Security.Permissions;


namespace ECRIS.Court.Controls
{
	/// <summary>
	/// Represents a custom build control - a text box that validates its numeric value on the client
	/// </summary>
    [DefaultProperty("Text"), ToolboxData("<{0}:TextBoxForNumerics runat=\"server\"> </{0}:TextBoxForNumerics>")]
    [AspNetHostingPermission(SecurityAction.Demand, Level = AspNetHostingPermissionLevel.Minimal)]
    [AspNetHostingPermission(SecurityAction.InheritanceDemand, Level = AspNetHostingPermissionLevel.Minimal)]
    public class TextBoxForNumerics : TextBox
    {
		[Category("Data"), DefaultValue("Invalid data value.\\nOnly numbers are allowed."), Bindable(false), Description("The message to display when the control has an invalid value.")]
		public virtual string ErrorMessage
		{
			get
			{
				// A missing ViewState entry casts to null and is returned as an empty string; the
				// DefaultValue attribute is only designer metadata and never sets this value.
				string text = (string) ViewState["ErrorMessage"];
				return text == null ? String.Empty : text;
			}
			set
			{
				ViewState["ErrorMessage"] = value;
			}
		}
				
		[Category("Data"), DefaultValue(TextBoxForNumericsType.Numerics), Bindable(false), Description("The type of self validation that the control must perform.")]
		public virtual TextBoxForNumericsType ControlType
		{
			get
			{
				// Falls back to Numerics when no type has been stored in ViewState.
				TextBoxForNumericsType type = TextBoxForNumericsType.Numerics;
				if (ViewState["ControlType"] != null)
				{
					type= (TextBoxForNumericsType)ViewState["ControlType"];
				}
				return type;
			}
			set
			{
				ViewState["ControlType"] = value; 
			}
		}

		
		[Category("Data"), DefaultValue((string)null), Localizable(true), Bindable(false), Description("The value of the control as nullable short")]
		public virtual short? ValueAsSortN
		{
			get 
			{
				short valueAsShort;
				// Null covers both empty text and text that fails to parse, so "40000", which
				// overflows short, also yields null.
				if (!String.IsNullOrEmpty(this.Text) && short.TryParse(this.Text, out valueAsShort))
					return new short?(valueAsShort);
				else 
					return null;
			}

			set 
			{
				// Writing null clears Text, so the getter returns null again and the round trip
				// holds.
				if (!value.HasValue)
					this.Text = "";
				else 
					this.Text = value.ToString();
			}
		}


		[Category("Data"), DefaultValue((string)null), Localizable(true), Bindable(false), Description("The value of the control as nullable short")]
		public virtual long? ValueAsLongN
		{
			get 
			{
				long valueAsLong;
				// Same rule as the short property with long's range, so "40000" parses here.
				if (!String.IsNullOrEmpty(this.Text) && long.TryParse(this.Text, out valueAsLong))
					return new long?(valueAsLong);
				else 
					return null;
			}

			set 
			{
				if (!value.HasValue)
					this.Text = "";
				else 
					this.Text = value.ToString();
			}
		}


		[Category("Data"), DefaultValue((string)null), Localizable(true), Bindable(false), Description("The value of the control as nullable decimal")]
		public virtual decimal? ValueAsDecimalN
		{
			get 
			{
				decimal valueAsDecimal;
				// decimal.TryParse uses the current culture here, so whether "1,5" or "1.5" parses
				// depends on the thread culture.
				if (!String.IsNullOrEmpty(this.Text) && decimal.TryParse(this.Text, out valueAsDecimal))
					return new decimal?(valueAsDecimal);
				else 
					return null;
			}

			set 
			{
				if (!value.HasValue)
					this.Text = "";
				else 
					this.Text = value.ToString();
			}
		}


		[Description("If the value of the control is a valid Short type instance")]
		public bool IsValidShortValue
		{
			get
			{
				short valueAsShort;
				// Empty text counts as valid, and only non-empty text that fails to parse returns
				// false: "" gives true, "abc" gives false.
				if (!String.IsNullOrEmpty(this.Text) && !short.TryParse(this.Text, out valueAsShort))
					return false;					
				return true;
			}
		}


		[Description("If the value of the control is a valid Decimal type instance")]
		public bool IsValidDecimalValue
		{
			get
			{
				decimal valueAsDecimal;
				// Same rule as the short check: empty is valid and only unparsable text is
				// rejected.
				if (!String.IsNullOrEmpty(this.Text) && !decimal.TryParse(this.Text, out valueAsDecimal))
					return false;					
				return true;
			}
		}


		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);
		}
        

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender (e);
			// Runs after base pre-render, so the script attribute is added on every render from
			// the current ControlType.
			switch(ControlType)
			{
				case TextBoxForNumericsType.Numerics :
				{
					Attributes.Add("onbeforedeactivate", "javascript:ValidateNumericTextBox('" + ClientID + "','" + ErrorMessage +"');");
					break;
				}

				case TextBoxForNumericsType.Short :
				{
					// Short and Decimal overwrite ErrorMessage with a resource text, which is also
					// saved to ViewState, so a message set on the control is replaced before it is
					// used.
					ErrorMessage = EcrisControl.Properties.Resources.Valid_values_are_numbers_from_0_to_32767;
					Attributes.Add("onbeforedeactivate", "javascript:ValidateShortNumber('" + ClientID + "','" + ErrorMessage +"',false);");
					break;
				}

				case TextBoxForNumericsType.Decimal :
				{
					ErrorMessage = EcrisControl.Properties.Resources.Please_specify_a_valid_value_money;
					Attributes.Add("onbeforedeactivate", "javascript:ValidateDecimalNumber('" + ClientID + "','" + ErrorMessage +"',false);");
					break;
				}
				case TextBoxForNumericsType.Long :
				{
					// Long and Numerics keep the stored ErrorMessage, which is an empty string
					// unless it has been set.
					Attributes.Add("onbeforedeactivate", "javascript:ValidateLongNumber('" + ClientID + "','" + ErrorMessage +"',false);");
					break;
				}

			}
			
		}
    }
}
