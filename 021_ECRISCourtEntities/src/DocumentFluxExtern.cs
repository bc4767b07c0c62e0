/*
 * Records one DocumentFluxExtern entry for a document: its own key, the owning Id_document, an
 * optional Id_institutie with its N_Institutie object, a name, an address number and four nullable
 * dates. Document holds a list of these, and the constructor creates an empty N_Institutie so the
 * nested object is present from the start.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable()]
    public class DocumentFluxExtern
    {
        private long id_document_flux_extern;

        public long Id_document_flux_extern
        {
            get { return id_document_flux_extern; }
            set { id_document_flux_extern = value; }
        }
        private long id_document;

        public long Id_document
        {
            get { return id_document; }
            set { id_document = value; }
        }
        /// <summary>
        /// Id_institutie and N_institutie are stored separately; setting the id does not load or
        /// change the object, and the reverse is also true.
        /// </summary>
        private Nullable<int> id_institutie;

        public Nullable<int> Id_institutie
        {
            get { return id_institutie; }
            set { id_institutie = value; }
        }

        private string denumire;

        public string Denumire
        {
            get { return denumire; }
            set { denumire = value; }
        }

        /// <summary>
        /// The four dates are independent nullable values, and nothing enforces an order between
        /// them.
        /// </summary>
        private Nullable<DateTime> data;

        public Nullable<DateTime> Data
        {
            get { return data; }
            set { data = value; }
        }


        private Nullable<DateTime> data_adresa;

        public Nullable<DateTime> Data_adresa
        {
            get { return data_adresa; }
            set { data_adresa = value; }
        }

        private string numar_adresa;

        public string Numar_adresa
        {
            get { return numar_adresa; }
            set { numar_adresa = value; }
        }

        private Nullable<DateTime> data_confirmare;

        public Nullable<DateTime> Data_confirmare
        {
            get { return data_confirmare; }
            set { data_confirmare = value; }
        }

        private Nullable<DateTime> destination_date;

        public Nullable<DateTime> Destination_Date
        {
            get { return destination_date; }
            set { destination_date = value; }
        }

        private ECRIS.Court.Entities.NationalNomenclature.N_Institutie _n_institutie;

        public ECRIS.Court.Entities.NationalNomenclature.N_Institutie N_institutie
        {
            get { return _n_institutie; }
            set { _n_institutie = value; }
        }



        #region Constructor
        /// <summary>
        /// After construction N_institutie is non-null but empty, so its contents do not match
        /// Id_institutie until a caller fills or replaces it; the setter also accepts null.
        /// </summary>
        public DocumentFluxExtern()
        {
            this.N_institutie = new ECRIS.Court.Entities.NationalNomenclature.N_Institutie();
        }
        #endregion
    }
}
