/*
 * Serializable data object that pairs an Id_sedinta and Id_dosar with an Id_personal, plus an
 * optional Presedinte flag and an optional Ordine. Setters write only when the value differs,
 * which adds no behaviour beyond assignment.
 */
using System;

namespace ECRIS.Court.Entities
{
	/// <summary>
	///Componenta sedintei
	/// </summary>
	[Serializable]
	public class Sedinta_Dosar_Componenta
	{
		private long _id_sedinta;
		private long _id_dosar;
		private int _id_personal;
		private bool? _presedinte;
		private short? _ordine;

		public Sedinta_Dosar_Componenta()
		{
		}

		public long Id_sedinta
		{
			get { return _id_sedinta;  }
			set 
			{
				if (_id_sedinta != value)
				{
					_id_sedinta = value;
				}
			}
		}

		public long Id_dosar
		{
			get { return _id_dosar;  }
			set 
			{
				if (_id_dosar != value)
				{
					_id_dosar = value;
				}
			}
		}

		public int Id_personal
		{
			get { return _id_personal;  }
			set 
			{
				if (_id_personal != value)
				{
					_id_personal = value;
				}
			}
		}

		/// <summary>
		/// Presedinte is a bool?, so it has three states; null stays distinct from false and passes
		/// the setter's lifted != test.
		/// </summary>
		public bool? Presedinte
		{
			get { return _presedinte;  }
			set 
			{
				if (_presedinte != value)
				{
					_presedinte = value;
				}
			}
		}

		public short? Ordine
		{
			get { return _ordine;  }
			set 
			{
				if (_ordine != value)
				{
					_ordine = value;
				}
			}
		}
	}
}
