/*
 * Defines the data model for electronic invoices in two parts. The first is a set of classes with
 * settable properties that describe an invoice to be produced: seller, general data, goods and
 * services, vehicles, payment and attachments. The second is a set of plain objects that
 * Newtonsoft.Json fills when reading a list of invoice state updates. Between them sit classes of
 * string constants that hold fixed codes such as TD01 or MP05, and only TipoDocumento adds
 * behaviour, turning a code back into a readable name. No class validates or converts its values,
 * and an unset section stays null.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data.Odbc;
using System;

namespace ConnectorFE.DBManager
{
    #region FEclasses
    /// <summary>
    /// Seller block of an outgoing invoice. Phone, fax and email are kept as three flat strings
    /// rather than as a nested object, so each one can be left null on its own.
    /// </summary>
    public class Invoice_CedentePrestatore
    {
        public CedentePrestatore_DatiAnagrafici_Type DatiAnagrafici_CedentePrestatore { get; set;}
        public CedentePrestatore_Sede Sede_CedentePrestatore { get; set;}
        public CedentePrestatore_StabileOrganizzazione StabileOrganizzazione_CedentePrestatore { get; set; }
        public CedentePrestatore_IscrizioneREA IscrizioneREA_CedentePrestatore { get; set; }
        public String Contatti_Telefono { get; set; }
        public String Contatti_Fax { get; set; }
        public String Contatti_Email { get; set; }
        public String RiferimentoAmministrazione { get; set; }
    }

    /// <summary>
    /// CapitaleSociale is a decimal, so when it is never set it reads as 0, and a missing share
    /// capital cannot be told apart from a real zero. SocioUnico and StatoLiquidazione are free
    /// strings that are not checked against any code list.
    /// </summary>
    public class CedentePrestatore_IscrizioneREA
    {
        public String Ufficio { get; set; }
        public String NumeroREA { get; set; }
        public decimal CapitaleSociale { get; set; }
        public String SocioUnico { get; set; }
        public String StatoLiquidazione { get; set; }
    }

    /// <summary>
    /// Only the goods and services section is a list, so one body can carry several entries. Every
    /// other section is a single object that is null when absent.
    /// </summary>
    public class InvoiceBody
    {

        public InvoiceBody_DatiGenerali Body_DatiGenerali { get; set; }
        public List<InvoiceBody_DatiBeniServizi> Body_DatiBeniServizi { get; set; }
        public InvoiceBody_DatiVeicoli Body_DatiVeicoli { get; set; }
        public InvoiceBody_DatiPagamento Body_DatiPagamento { get; set; }
        public InvoiceBody_Allegati Body_Allegati { get; set; }
    }

    /// <summary>
    /// Dates and the document number are plain strings, so their format and length rest entirely on
    /// whoever fills them. The total is a decimal while Arrotondamento is text, which means the two
    /// are not summed or checked against each other here.
    /// </summary>
    public class InvoiceBody_DatiGenerali
    {

        public string TipoDocumento { get; set; }  /* TD01,... */
        public string Divisa { get; set; } /* EUR */
        public string Data { get; set; } /* Da Data a stringa iso */
        public string Numero { get; set; } /* Numero documento come stringa 10 caratteri max*/

        public DatiGenerali_DatiRitenuta DatiRitenuta { get; set; }
        public DatiGenerali_DatiBollo DatiBollo { get; set; }
        public DatiGenerali_CassaPrevidenziale CassaPrevidenziale { get; set; }
        /// <summary>
        /// A list, so a document can carry any number of discounts and surcharges, applied in
        /// whatever order the list holds them.
        /// </summary>
        public List<DatiGenerali_ScontoMaggiorazione> ScontoMaggiorazione { get; set; }
        public decimal ImportoTotaleDocumento { get; set; }  /* Totale documento*/
        public string Arrotondamento { get; set; } /* 0.00*/
        public string Causale { get; set; }
        public string Art73 { get; set; }
        public List<DatiGenerali_DatiDDT> DatiDDT { get; set; }

        public DatiGenerali_DatiTrasporto DatiTrasporto { get; set; }

        /// <summary>
        /// The referenced main invoice is flattened into two sibling strings instead of a nested
        /// type, so both have to be set together to describe one reference.
        /// </summary>
        public string FatturaPrincipale_Numero { get; set; }
        public string FatturaPrincipale_Data { get; set; }

    }

    /// <summary>
    /// Every field is a string, including the amount and the rate, so no numeric parsing or
    /// rounding happens at this level.
    /// </summary>
    public class DatiGenerali_DatiRitenuta
    {
        public string TipoRitenuta { get; set; }
        public string ImportoRitenuta { get; set; }
        public string AliquotaRitenuta { get; set; }
        public string CausalePagamento { get; set; }
    }

    /// <summary>
    /// ImportoBollo defaults to 0 when the stamp duty is not set.
    /// </summary>
    public class DatiGenerali_DatiBollo
    {
        public String BolloVirtuale { get; set; }
        public decimal ImportoBollo { get; set; }
    }

    /// <summary>
    /// Same shape as DatiBeniServizi_ScontoMaggiorazione, but a separate type, so a value of one
    /// cannot be assigned to the other without copying fields.
    /// </summary>
    public class DatiGenerali_ScontoMaggiorazione
    {
        public String Tipo { get; set; }
        public decimal Percentuale { get; set; }
        public decimal Importo { get; set; }
    }

    public class DatiGenerali_DatiDDT
    {
        public String NumeroDDT { get; set; }
        public String DataDDT { get; set; }
        public string RiferimentoNumeroLinea { get; set; } /* Da stringhe integer separate da virgola */
    }

    /// <summary>
    /// Carrier identity (tax id, name or company name, licence) and transport details are kept
    /// together in one flat class. Weights, package count and timestamps are strings, so units and
    /// formats are taken as given.
    /// </summary>
    public class DatiGenerali_DatiTrasporto
    {
        public string IDFiscaleIVA { get; set; }
        public string IDPaese { get; set; }
        public string IDCodice { get; set; }
        public string CodiceFiscale { get; set; }
        public string Denominazione { get; set; }
        public string Nome { get; set; }
        public string Cognome { get; set; }
        public string Titolo { get; set; }
        public string CodEORI { get; set; }
        public string NumeroLicenzaGuida { get; set; }

        public string MezzoTrasporto { get; set; }
        public string CausaleTrasporto { get; set; }
        public string NumeroColli { get; set; }
        public string Descrizione { get; set; }
        public string UnitaMisuraPeso { get; set; }
        public string PesoLordo { get; set; }
        public string PesoNetto { get; set; }
        public string DataOraRitiro { get; set; }
        public string DataInizioTrasporto { get; set; }
        public string TipoResa { get; set; }
        public string IndirizzoResa { get; set; }
        public string NumeroCivicoResa { get; set; }
        public string CapResa { get; set; }
        public string ComuneResa { get; set; }
        public string ProvinciaResa { get; set; }
        public string NazioneResa { get; set; }
        public string DataOraConsegna { get; set; }
    }

    /// <summary>
    /// Line-level twin of DatiGenerali_ScontoMaggiorazione. Percentuale and Importo both default to
    /// 0, so an unset field cannot be told apart from an explicit zero.
    /// </summary>
    public class DatiBeniServizi_ScontoMaggiorazione
    {
        public String Tipo { get; set; }
        public decimal Percentuale { get; set; }
        public decimal Importo { get; set; }
    }

    public class InvoiceBody_DatiVeicoli
    {
        public string Data { get; set; }
        public string TotalePercorso { get; set; }
    }

    /// <summary>
    /// One payment condition groups a list of payment detail entries, so a single condition can be
    /// split over several instalments.
    /// </summary>
    public class InvoiceBody_DatiPagamento
    {
        public string CondizionePagamento { get; set; }
        public List<DatiPagamento_Dettaglio> Pagamento_Dettaglio { get; set; }
    }

    /// <summary>
    /// A body holds one attachment. Its content is carried as a string in Attachment, next to the
    /// name, format and compression fields that describe it.
    /// </summary>
    public class InvoiceBody_Allegati
    {
        public string NomeAttachment { get; set; }/* nome senza estensione*/
        public string AlgoritmoCompressione { get; set; }
        public string FormatoAttachment { get; set; }
        public string DescrizioneAttachment { get; set; }
        public string Attachment { get; set; }
    }

    /// <summary>
    /// Holds only const strings. Const values are copied into every assembly that uses them at
    /// compile time, so changing one requires rebuilding those callers.
    /// </summary>
    public class RegimeFiscale
   {
     public const string RFOrdinario = "RF01";
     public const string RFContribuentiMinimi = "RF02";
     public const string RFAgricolturaAttivitaLegatePesca = "RF04";
     public const string RFVenditaSaliTabacchi = "RF05";
     public const string RFCommercioFiammiferi = "RF06";
     public const string RFEditoria = "RF07";
     public const string RFGestioneServiziTelefoniaPubblica = "RF08";
     public const string RFRivenditaDocumentiTrasportoPubblicoSosta = "RF09";
     public const string RFIntrattenimentiGiochiAttivitàDPR640 = "RF10";
     public const string RFAgenzieViaggiTurismo = "RF11";
     public const string RFAgriturismo = "RF12";
     public const string RFVenditeDomicilio = "RF13";
     public const string RFRivenditebeniUsatiArteAntiquariatoCollezione = "RF14";
     public const string RFAgenzieVenditeAstaArteAntiquariatoCollezione = "RF15";
     public const string RFIVACassaPA = "RF16";
     public const string RFIVACassa = "RF17";
     public const string RFAltro = "RF18";
     public const string RFRegimeForfettario = "RF19";
   }

  /// <summary>
  /// Pension fund codes, kept as constants in the same way as RegimeFiscale.
  /// </summary>
  public class TipoCassa
  {
     public const string TCCassaNazionalePrevidenzaAssistenzaAvvocatiProcuratoriLegali = "TC01";
     public const string TCCassaPrevidenzaDottoriCommercialisti = "TC02";
     public const string TCCassaPrevidenzaAssistenzaGeometri = "TC03";
     public const string TCCassaNazionalePrevidenzaAssistenzaIngegneriArchitettiLiberiProfessionisti = "TC04";
     public const string TCCassaNazionaleNotariato = "TC05";
     public const string TCCassaNazionalePrevidenzaAssistenzaRagionieriPeritiCommerciali = "TC06";
     public const string TCENASARCO = "TC07";
     public const string TCENPACL = "TC08";
     public const string TCENPAM = "TC09";
     public const string TCENPAF = "TC10";
     public const string TCENPAV = "TC11";
     public const string TCENPAIA = "TC12";
     public const string TCFondoPrevidenzaImpiegatiImpreseSpedizioneAgenzieMarittime = "TC13";
     public const string TCINPGI = "TC14";
     public const string TCONAOSI = "TC15";
     public const string TCCASAGIT = "TC16";
     public const string TCEPPI = "TC17";
     public const string TCEPAP = "TC18";
     public const string TCENPAB = "TC19";
     public const string TCENPAPI = "TC20";
     public const string TCENPAPAP = "TC21";
     public const string TCINPS = "TC22";
  }

  /// <summary>
  /// Payment method codes. They are plain strings, so any string can still be stored where one of
  /// these is expected.
  /// </summary>
  public class ModalitaPagamento
  {
     public const string MPContanti = "MP01";
     public const string MPAssegno = "MP02";
     public const string MPAssegnoCircolare = "MP03";
     public const string MPContantiPressoTesoreria = "MP04";
     public const string MPBonifico = "MP05";
     public const string MPVagliaCambiario = "MP06";
     public const string MPBollettinoBancario = "MP07";
     public const string MPCartaPagamento = "MP08";
     public const string MPRID = "MP09";
     public const string MPRIDUtenze = "MP10";
     public const string MPRIDVeloce = "MP11";
     public const string MPRIBA = "MP12";
     public const string MPMAV = "MP13";
     public const string MPQuietanzaErario = "MP14";
     public const string MPGirocontoContiContabilitaSpeciale = "MP15";
     public const string MPDomiciliazioneBancaria = "MP16";
     public const string MPDomiciliazionePostale = "MP17";
     public const string MPBollettinoCCPostale = "MP18";
     public const string MPSEPADirectDebit = "MP19";
     public const string MPSEPADirectDebitCORE = "MP20";
     public const string MPSEPADirectDebitB2B = "MP21";
     public const string MPTrattenutaSommeRiscosse = "MP22";
   }

    /// <summary>
    /// Document type codes together with a reverse lookup. TD20 is declared out of numeric order,
    /// which has no effect because the switch matches on values, not on declaration order.
    /// </summary>
    public class TipoDocumento
    {
        public const string TDFattura = "TD01";
        public const string TDAccontoAnticipoFattura = "TD02";
        public const string TDAccontoAnticipoParcella = "TD03";
        public const string TDNotaCredito = "TD04";
        public const string TDNotaDebito = "TD05";
        public const string TDParcella = "TD06";
        public const string TDAutofattura = "TD20";
        public const string TDFatturaSemplificata = "TD07";
        public const string TDNotaCreditoSemplificata = "TD08";

        /// <summary>
        /// Matches the code against the constants above with an ordinal, case-sensitive string
        /// switch. For example "TD20" gives "Autofattura", while "td20", an unknown code or null
        /// matches no case and returns the empty string, never null.
        /// </summary>
        public static string GetTipoDocumentoDescription(string pCodTipo)
        {
            string vDesc = "";

            switch (pCodTipo)
            {
                case TDFattura:
                    vDesc = "Fattura";
                    break;
                case TDAccontoAnticipoFattura:
                    vDesc = "AccontoAnticipoFattura";
                    break;
                case TDAccontoAnticipoParcella:
                    vDesc = "AccontoAnticipoParcella";
                    break;
                case TDNotaCredito:
                    vDesc = "NotaCredito";
                    break;

                case TDNotaDebito:
                    vDesc = "NotaDebito";
                    break;

                case TDParcella:
                    vDesc = "Parcella";
                    break;

                case TDAutofattura:
                    vDesc = "Autofattura";
                    break;

                case TDFatturaSemplificata:
                    vDesc = "FatturaSemplificata";
                    break;

                case TDNotaCreditoSemplificata:
                    vDesc = "NotaCreditoSemplificata";
                    break;
            }
            return vDesc;
        }

    }

    /// <summary>
    /// VAT nature codes N1 to N7, used as plain strings like the other code tables.
    /// </summary>
    public class NaturaIVA
    {
        public const string NEscluseArt15 = "N1";
        public const string NNonSoggette = "N2";
        public const string NNonImponibili = "N3";
        public const string NEsenti = "N4";
        public const string NRegimeMargineIVANonEspostaFattura = "N5";
        public const string NInversioneContabileReverseCharge = "N6";
        public const string NIVAAssoltaAltroStatoUE = "N7";

    }

    #endregion

    #region POCO
    /// <summary>
    /// Maps the JSON array "message" onto messagesText.
    /// </summary>
    public class ExtInfo
    {
        [Newtonsoft.Json.JsonProperty("message")]
        public List<string> messagesText { get; set; }
    }

    /// <summary>
    /// Top-level object of a state update response. The JSON field "UpdatedBillList" fills
    /// InvoiceStates, and a missing NextTimeId leaves the int at 0.
    /// </summary>
    public class RootObject
    {
        [Newtonsoft.Json.JsonProperty("NextTimeId")]
        public int NextTimeId { get; set; }
        [Newtonsoft.Json.JsonProperty("UpdatedBillList")]
        public IList<InvoiceState> InvoiceStates { get; set; }
    }

    /// <summary>
    /// One state entry. All timestamps stay as received strings and are not parsed as dates.
    /// </summary>
    public class InvoiceState
    {
        [Newtonsoft.Json.JsonProperty("Id")]
        public string Id { get; set; }
        [Newtonsoft.Json.JsonProperty("GroupId")]
        public string GroupId { get; set; }
        [Newtonsoft.Json.JsonProperty("CompanyId")]
        public string CompanyId { get; set; }
        [Newtonsoft.Json.JsonProperty("BillId")]
        public string BillId { get; set; }
        [Newtonsoft.Json.JsonProperty("State")]
        public string State { get; set; }
        /// <summary>
        /// Typed as object, so Newtonsoft stores whatever JSON appears here (object, array or
        /// value) without mapping it to a class.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("ExtState")]
        public object ExtState { get; set; }
        /// <summary>
        /// The nested invoice JSON is mapped onto JsonObj. By default Newtonsoft ignores fields
        /// that have no matching property, so only the parts declared below are kept.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("Json")]
        public JsonObj Json { get; set; }
        [Newtonsoft.Json.JsonProperty("ExtInfo")]
        public ExtInfo ExtInfo { get; set; }
        [Newtonsoft.Json.JsonProperty("LastChangeTime")]
        public string LastChangeTime { get; set; }
        [Newtonsoft.Json.JsonProperty("DeliveryDateTime")]
        public string DeliveryDateTime { get; set; }
        [Newtonsoft.Json.JsonProperty("NotDeliveryDateTime")]
        public string NotDeliveryDateTime { get; set; }
    }

    /// <summary>
    /// Has no JsonProperty attributes. Newtonsoft then falls back to a case-insensitive name match,
    /// so extInfo is filled from either "extInfo" or "ExtInfo".
    /// </summary>
    public class JsonObj
    {
        public FatturaElettronicaHeader FatturaElettronicaHeader { get; set; }
        public FatturaElettronicaBody FatturaElettronicaBody { get; set; }
        public ExtInfo extInfo { get; set; }
    }

    public class FatturaElettronicaHeader
    {
        public DatiTrasmissione DatiTrasmissione { get; set; }
        public CedentePrestatore CedentePrestatore { get; set; }
    }

    /// <summary>
    /// Read-side seller with only DatiAnagrafici. It is a different type from
    /// Invoice_CedentePrestatore, used for building invoices, and the two are not interchangeable.
    /// </summary>
    public class CedentePrestatore
    {
        public DatiAnagrafici DatiAnagrafici { get; set; }
    }

    /// <summary>
    /// ImportoTotaleDocumento is a string here, while InvoiceBody_DatiGenerali holds it as a
    /// decimal, so moving a value between the two models needs a parse or a format step.
    /// </summary>
    public class DatiGeneraliDocumento
    {
        public string TipoDocumento { get; set; }
        public string Divisa { get; set; }
        public string Data { get; set; }
        public string Numero { get; set; }
        public string ImportoTotaleDocumento { get; set; }
    }

    public class DatiGenerali
    {
        public DatiGeneraliDocumento DatiGeneraliDocumento { get; set; }
    }

    public class DatiBeniServizi
    {
        public List<DatiRiepilogo> DatiRiepilogo { get; set; }
    }

    /// <summary>
    /// Amounts here are doubles, while the outgoing model uses decimal, so values coming from this
    /// side go through binary floating point.
    /// </summary>
    public class DatiRiepilogo
    {
        public double AliquotaIVA { get; set; }
        public double SpeseAccessorie { get; set; }
        public double Arrotondamento { get; set; }
        public double ImponibileImporto { get; set; }
        public double Imposta { get; set; }
    }

    /// <summary>
    /// Same shape as IdFiscaleIVA, but a separate type that JSON fills on its own.
    /// </summary>
    public class IdTrasmittente
    {
        public string IdPaese { get; set; }
        public string IdCodice { get; set; }
    }

    public class IdFiscaleIVA
    {
        public string IdPaese { get; set; }
        public string IdCodice { get; set; }
    }

    public class Anagrafica
    {
        public string Denominazione { get; set; }
        public string Nome { get; set; }
        public string Cognome { get; set; }
    }

    public class FatturaElettronicaBody
    {
        public DatiGenerali DatiGenerali { get; set; }
        public DatiBeniServizi DatiBeniServizi { get; set; }
    }

    /// <summary>
    /// Pairs a token with a base URI as two independent strings. Nothing here checks either one.
    /// </summary>
    public class APIStructure
    {
        public string Admin_Token { get; set; }
        public string Main_URI { get; set; }
    }
    #endregion
}
