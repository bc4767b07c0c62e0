/*
 * Serializable data object for one record keyed by Id_sedinta_dosar_taxa and tied to an Id_dosar,
 * carrying a decimal Valoare, a Platitor string, a Platita flag and several optional links.
 * Setters write only on a change and apply no checks, so negative or zero amounts and null strings
 * are stored as given.
 */
using System;

namespace ECRIS.Court.Entities
{
	[Serializable]
	public class Sedinta_Dosar_Taxa
	{
		private long _id_sedinta_dosar_taxa;
		private int? _id_tiptaxa;
		private DateTime? _data;
		/// <summary>
		/// decimal keeps base-10 amounts exact, so 0.1 + 0.2 sums to exactly 0.3 here, unlike with
		/// double.
		/// </summary>
		private decimal _valoare;
		private long _id_dosar;
		private string _platitor;
		private long? _id_parte;
		private long? _id_parinte;
		private bool _platita;
		/// <summary>
		/// Unlike in the other classes here, Id_sedinta is nullable in this one, so a record can
		/// exist with no Id_sedinta at all; Id_parte and Id_parinte are optional in the same way.
		/// </summary>
		private long? _id_sedinta;

		public Sedinta_Dosar_Taxa()
		{
		}

		public long Id_sedinta_dosar_taxa
		{
			get { return _id_sedinta_dosar_taxa;  }
			set 
			{
				if (_id_sedinta_dosar_taxa != value)
				{
					_id_sedinta_dosar_taxa = value;
				}
			}
		}

		public int? Id_tiptaxa
		{
			get { return _id_tiptaxa;  }
			set 
			{
				if (_id_tiptaxa != value)
				{
					_id_tiptaxa = value;
				}
			}
		}

		public DateTime? Data
		{
			get { return _data;  }
			set 
			{
				if (_data != value)
				{
					_data = value;
				}
			}
		}

		public decimal Valoare
		{
			get { return _valoare;  }
			set 
			{
				if (_valoare != value)
				{
					_valoare = value;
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

		public string Platitor
		{
			get { return _platitor;  }
			set 
			{
				if (_platitor != value)
				{
					_platitor = value;
				}
			}
		}

		public long? Id_parte
		{
			get { return _id_parte;  }
			set 
			{
				if (_id_parte != value)
				{
					_id_parte = value;
				}
			}
		}

		public long? Id_parinte
		{
			get { return _id_parinte;  }
			set 
			{
				if (_id_parinte != value)
				{
					_id_parinte = value;
				}
			}
		}

		public bool Platita
		{
			get { return _platita;  }
			set 
			{
				if (_platita != value)
				{
					_platita = value;
				}
			}
		}

		public long? Id_sedinta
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
	}
}
