/*
 * Holds one record that ties an Id_sedinta to an Id_dosar as a serializable data object, with
 * ordering, decision, time, date and text fields. Every property wraps a private field, and each
 * setter writes only when the new value differs. Nothing else happens on a change, so the effect
 * is the same as a plain assignment. No validation runs, so nulls, empty strings and any numeric
 * value are stored as given.
 */
using System;

namespace ECRIS.Court.Entities
{
	/// <summary>
	/// [Serializable] lets runtime serializers copy every private field below, the byte array
	/// included, along with the object.
	/// </summary>
	[Serializable]
	public class Sedinta_Dosar
	{
		private long _id_sedinta;
		private long _id_dosar;
		private short _ordine;
		private int? _id_tipdecizie;
		private bool _decizie_finala;
		private string _obiect_sedinta;
		private long? _id_procuror;
		private string _ora;
		private string _solutie_sumar;
		private bool _prim_termen;
		private bool _repartizat_automat;
		private DateTime _data_inregistrare;
		private string _motiv;
		private DateTime? _data_pronuntare;
		private byte[] _ts;
		/// <summary>
		/// Both int ids start at 0, which is also the int default, so a new instance reports 0 for
		/// them until a setter runs; unlike Id_tipdecizie, they cannot hold null.
		/// </summary>
		private int _reasonOfPostponementId=0;
		private int _effectuatedActsId=0;
		private string _minutes;

		public Sedinta_Dosar()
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

		public short Ordine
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

		public int? Id_tipdecizie
		{
			get { return _id_tipdecizie;  }
			// The lifted != on int? treats null and any number as different, so switching between
			// null and a value always writes.
			set 
			{
				if (_id_tipdecizie != value)
				{
					_id_tipdecizie = value;
				}
			}
		}

		public bool Decizie_finala
		{
			get { return _decizie_finala;  }
			set 
			{
				if (_decizie_finala != value)
				{
					_decizie_finala = value;
				}
			}
		}

		public string Obiect_sedinta
		{
			get { return _obiect_sedinta;  }
			set 
			{
				if (_obiect_sedinta != value)
				{
					_obiect_sedinta = value;
				}
			}
		}

		public long? Id_procuror
		{
			get { return _id_procuror;  }
			set 
			{
				if (_id_procuror != value)
				{
					_id_procuror = value;
				}
			}
		}

		public string Ora
		{
			get { return _ora;  }
			set 
			{
				if (_ora != value)
				{
					_ora = value;
				}
			}
		}

		public string Solutie_sumar
		{
			get { return _solutie_sumar;  }
			set 
			{
				if (_solutie_sumar != value)
				{
					_solutie_sumar = value;
				}
			}
		}

		public bool Prim_termen
		{
			get { return _prim_termen;  }
			set 
			{
				if (_prim_termen != value)
				{
					_prim_termen = value;
				}
			}
		}

		public bool Repartizat_automat
		{
			get { return _repartizat_automat;  }
			set 
			{
				if (_repartizat_automat != value)
				{
					_repartizat_automat = value;
				}
			}
		}

		public DateTime Data_inregistrare
		{
			get { return _data_inregistrare;  }
			set 
			{
				if (_data_inregistrare != value)
				{
					_data_inregistrare = value;
				}
			}
		}

		public string Motiv
		{
			get { return _motiv;  }
			set 
			{
				if (_motiv != value)
				{
					_motiv = value;
				}
			}
		}

		public DateTime? Data_pronuntare
		{
			get { return _data_pronuntare;  }
			set 
			{
				if (_data_pronuntare != value)
				{
					_data_pronuntare = value;
				}
			}
		}

		public byte[] Ts
		{
			get { return _ts;  }
			set 
			{
				// For a byte[], the != test compares references, so a different array with the
				// same bytes is still stored; the getter returns the stored array itself, so
				// changing its elements changes this object's state.
				if (_ts != value)
				{
					_ts = value;
				}
			}
		}

		public int ReasonOfPostponementId
		{
			get { return _reasonOfPostponementId; }
			set
			{
				if (_reasonOfPostponementId != value)
				{
					_reasonOfPostponementId = value;
				}
			}
		}

		public int EffectuatedActsId
		{
			get { return _effectuatedActsId; }
			set
			{
				if (_effectuatedActsId != value)
				{
					_effectuatedActsId = value;
				}
			}
		}

		public string Minutes
		{
			get { return _minutes; }
			set
			{
				if (_minutes != value)
				{
					_minutes = value;
				}
			}
		}
	}
}
