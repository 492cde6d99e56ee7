/*
 * Plain data holders nested in TableStructure, with no logic of their own: a customer record, an
 * invoice record that carries its JSON text and state, and a tax-rate record whose property names
 * pair TAB_GEN column names with a suffix.
 */
using System;

namespace ConnectorFE.DBManager
{
    public class TableStructure
    {
        public class objCUSTOMER
        {
            // CLIENTE
            public string ANCODICE { get; set; }
            public string ANDESCRI { get; set; }
            public string ANDESCR2 { get; set; }
            public string ANINDIRI { get; set; }
            public string AN___CAP { get; set; }
            public string ANLOCALI { get; set; }
            public string ANPROVIN { get; set; }
            public string ANNUMCEL { get; set; }
            public string AN_EMAIL { get; set; }
            public string WSDT { get; set; }
            public string TOKEN { get; set; }
        }

        public class objINVOICE
        {
            public int InvoiceID { get; set; }
            public int InvoiceRow_ID { get; set; }
            /// <summary>
            /// Nullable, unlike the two int IDs above, so "no value" stays distinct from 0.
            /// </summary>
            public int? W_INVOICEID { get; set; }
            public string WSDT { get; set; }
            public string JsonInvoice { get; set; }

            public string InvoiceState { get; set; } 
        }

        public class objIVA
        {
            /// <summary>
            /// TGDESCR, TGTESTO3 and TGSPUNTA2 are the TAB_GEN columns that the TOTALI_IVA query in
            /// WDataManager selects, and TGVALORE is the column its INVOICE query reads as
            /// RigaAliqIVA.
            /// </summary>
            public string TGDESCR_RifNorm { get; set; }

            public string TGTESTO3_Natura { get; set; }

            public decimal TGVALORE_Aliquota { get; set; }

            public Byte TGSPUNTA2_ApplicaBollo { get; set; } 
        }

    }
}
