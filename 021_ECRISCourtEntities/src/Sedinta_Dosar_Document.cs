/*
 * Serializable data object that links an Id_document to an Id_sedinta and Id_dosar under its own
 * Id_sedinta_dosar_document; all four are non-nullable long values, so an unset one reads as 0.
 */
using System;

namespace ECRIS.Court.Entities
{
	[Serializable]
	public class Sedinta_Dosar_Document
	{
		private long _id_sedinta_dosar_document;
		private long _id_sedinta;
		private long _id_dosar;
		private long _id_document;

		public Sedinta_Dosar_Document()
		{
		}

		public long Id_sedinta_dosar_document
		{
			get { return _id_sedinta_dosar_document;  }
			set 
			{
				// The differs-check only skips a redundant write; the stored result is the same as
				// assigning directly.
				if (_id_sedinta_dosar_document != value)
				{
					_id_sedinta_dosar_document = value;
				}
			}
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

		public long Id_document
		{
			get { return _id_document;  }
			set 
			{
				if (_id_document != value)
				{
					_id_document = value;
				}
			}
		}
	}
}
