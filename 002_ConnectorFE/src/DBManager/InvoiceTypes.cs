/*
 * Plain data holders with auto-properties and no logic, so nothing here checks, converts or fills
 * in a value. The parts fit together by nesting: the buyer holds its address, fiscal
 * representative and permanent establishment as child objects, and each goods or service line
 * holds lists of discounts and summary rows. Reference members (strings, child objects, lists)
 * start as null, and numeric members start at 0 until a caller sets them.
 */
using System.Collections.Generic;

namespace ConnectorFE.DBManager
{
    /// <summary>
    /// Invoice parts that the export (FrmConnectFE.Invoice_Procedure, PrimoParser.FatturaElettronica_ToJSON)
    /// and the import of received invoices (JsonObj) use; only the members they use.
    /// </summary>
    public class CedentePrestatore_DatiAnagrafici_Type
    {
        /// <summary>
        /// Tax identity is kept here as flat strings, unlike DatiAnagrafici below, which nests it
        /// in an IdFiscaleIVA object, so code moving data between the two shapes has to map the
        /// members one by one.
        /// </summary>
        public string IDFiscaleIVA { get; set; }
        public string IDPaese { get; set; }
        public string IDCodice { get; set; }
        public string CodiceFiscale { get; set; }
        public string Denominazione { get; set; }
        public string Nome { get; set; }
        public string Cognome { get; set; }
        public string CodEORI { get; set; }
        public string AlboProfessionale { get; set; }
        public string ProvinciaAlbo { get; set; }
        public string NumeroIscrizioneAlbo { get; set; }
        /// <summary>
        /// Dates are plain strings, so their format is whatever the writer stores; no parsing
        /// happens in this type.
        /// </summary>
        public string DataIscrizioneAlbo { get; set; }
        public string RegimeFiscale { get; set; }
    }

    /// <summary>
    /// This type has the same members as CessionarioCommittente_Sede but is a separate type, so an
    /// instance of one cannot be assigned where the other is expected; copying needs
    /// member-by-member assignment.
    /// </summary>
    public class CedentePrestatore_Sede
    {
        public string Indirizzo { get; set; }
        public string NumeroCivico { get; set; }
        public string CAP { get; set; }
        public string Comune { get; set; }
        public string Provincia { get; set; }
        public string Nazione { get; set; }
    }

    public class CessionarioCommittente_Sede
    {
        public string Indirizzo { get; set; }
        public string NumeroCivico { get; set; }
        public string CAP { get; set; }
        public string Comune { get; set; }
        public string Provincia { get; set; }
        public string Nazione { get; set; }
    }

    public class Invoice_CessionarioCommittente
    {
        public string IDFiscaleIVA { get; set; }
        public string IDPaese { get; set; }
        public string IDCodice { get; set; }
        public string CodiceFiscale { get; set; }
        public string Denominazione { get; set; }
        public string Nome { get; set; }
        public string Cognome { get; set; }
        /// <summary>
        /// These three child objects are null on a new instance, so readers must check them before
        /// reading their members.
        /// </summary>
        public CessionarioCommittente_Sede CessionarioSede { get; set; }
        public Invoice_RappresentanteFiscale Cessionario_RappresentanteFiscale { get; set; }
        public CedentePrestatore_StabileOrganizzazione CessionarioStabileOrganizzazione { get; set; }
    }

    public class InvoiceBody_DatiBeniServizi
    {
        public int NumeroLinea { get; set; }
        public string TipoCessionePrestazione { get; set; }
        public string CodiceArticolo { get; set; }
        public string CodiceArticolo_Tipo { get; set; }
        public string CodiceArticolo_Valore { get; set; }
        public string Descrizione { get; set; }
        /// <summary>
        /// Amounts use decimal, so sums such as Quantita times PrezzoUnitario are exact in base
        /// ten; an unset amount reads as 0.
        /// </summary>
        public decimal Quantita { get; set; }
        public string UnitaMisura { get; set; }
        public string DataInizioPeriodo { get; set; }
        public string DataFinePeriodo { get; set; }
        public decimal PrezzoUnitario { get; set; }
        /// <summary>
        /// The list is not created by the class, so calling Add on a new instance throws
        /// NullReferenceException until a list is assigned.
        /// </summary>
        public List<DatiBeniServizi_ScontoMaggiorazione> ScontoMaggiorazione { get; set; }
        public decimal PrezzoTotale { get; set; }
        public decimal AliquotaIVA { get; set; }
        /// <summary>
        /// Ritenuta is a string, unlike the decimal amounts around it, so nothing here limits it to
        /// a number.
        /// </summary>
        public string Ritenuta { get; set; }
        public string Natura { get; set; }
        public string RiferimentoAmministrazione { get; set; }
        /// <summary>
        /// Summary rows sit inside each line here, so a total across lines means walking every
        /// line's list.
        /// </summary>
        public List<DatiBeniServizi_DatiRiepilogo> DatiRiepilogo { get; set; }
    }

    public class DatiBeniServizi_DatiRiepilogo
    {
        public decimal AliquotaIVA { get; set; }
        public string Natura { get; set; }
        public decimal SpeseAccessorie { get; set; }
        public decimal Arrotondamento { get; set; }
        public decimal ImponibileImporto { get; set; }
        public decimal Imposta { get; set; }
        public string EsigibilitaIVA { get; set; }
        public string RiferimentoNormativo { get; set; }
    }

    public class DatiPagamento_Dettaglio
    {
        public string Beneficiario { get; set; }
        public string ModalitaPagamento { get; set; }
        public string DatiRiferimentoTerminiPagamento { get; set; }
        /// <summary>
        /// Payment days, dates and discount are strings, while ImportoPagamento is a decimal that
        /// reads 0 when unset.
        /// </summary>
        public string GiorniTerminiPagamento { get; set; }
        public string DataScadenzaPagamento { get; set; }
        public decimal ImportoPagamento { get; set; }
        public string CodUfficioPostale { get; set; }
        public string CognomeQuietanzante { get; set; }
        public string NomeQuietanzante { get; set; }
        public string CFQuietanzante { get; set; }
        public string TitoloQuietanzante { get; set; }
        public string IstitutoFinanziario { get; set; }
        public string IBAN { get; set; }
        public string ABI { get; set; }
        public string CAB { get; set; }
        public string BIC { get; set; }
        public string ScontoPagamentoAnticipato { get; set; }
        public string DataLimitePagamentoAnticipato { get; set; }
        public string PenalitaPagamentiRitardati { get; set; }
        public string DataDecorrenzaPenale { get; set; }
        public string CodicePagamento { get; set; }
    }

    /// <summary>
    /// Seller identity of a received invoice (JsonObj).
    /// </summary>
    public class DatiAnagrafici
    {
        public IdFiscaleIVA IdFiscaleIVA { get; set; }
        public string CodiceFiscale { get; set; }
        public Anagrafica Anagrafica { get; set; }
    }

    /// <summary>
    /// These classes have no members, so an instance holds no data of its own.
    /// </summary>
    public class DatiTrasmissione { }

    public class CedentePrestatore_StabileOrganizzazione { }

    public class DatiGenerali_CassaPrevidenziale { }

    public class Invoice_RappresentanteFiscale { }

    public class Invoice_TerzoIntermediarioOSoggettoEmittente { }
}

namespace ConnectorFE.Utils.Lib.Helpers { }

namespace ConnectorFE.FEManager { }
