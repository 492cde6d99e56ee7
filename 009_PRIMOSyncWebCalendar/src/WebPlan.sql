-- Schema of the temporary database DB\WebPlan.mdb of PRIMOGetWeb (SQLite, read through the Jet stand-in):
-- WEB_MAST queues agenda events between the web and Primo, WEB_CUSTOMER the customers registered on the web.
CREATE TABLE WEB_MAST (
  wmWebSerial INTEGER, wmEventID INTEGER, wmStartDT DATETIME, wmEndDT DATETIME, wmCodPlanning VARCHAR(10),
  wmCodCliente VARCHAR(15), wmCodOperatore INTEGER, wmCodRisorsa INTEGER, wmCodArticolo VARCHAR(20), wmDuration INTEGER,
  wmSTATO TINYINT, wmAzione VARCHAR(1), wmGetEventDT DATETIME, wmEventNote TEXT, wmBookingID INTEGER,
  wmBookingSearchStart VARCHAR(10), wmBookingSearchEnd VARCHAR(10), wmBookingConfirmed INTEGER
);
CREATE TABLE WEB_CUSTOMER (
  wmWebIdmUserId VARCHAR(50), wmCodCliente VARCHAR(15), wmName VARCHAR(40), wmSurname VARCHAR(40),
  wmDateOfBirth VARCHAR(10), wmSex VARCHAR(1), wmAddress VARCHAR(80), wmPostalCode VARCHAR(8), wmCity VARCHAR(40),
  wmArea VARCHAR(2), wmTelephone VARCHAR(20), wmEmail VARCHAR(80), wmFiscalCode VARCHAR(20), wmMobile VARCHAR(20),
  wmGetCustomerDT DATETIME
);
