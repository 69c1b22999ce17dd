-- Sample rows for the web example, loaded into the DB2 stand-in after stubs/start-db2.sh.
INSERT INTO Users VALUES ('U0001', 'Sales', 'tanaka', 'password', '', 0, 100, 0, 0, 'U0001', '0', '0');
INSERT INTO Users VALUES ('U0002', 'Design', 'suzuki', 'password', '', 0, 100, 0, 0, 'U0001', '0', '0');

INSERT INTO JobInfo (LCJobID, PbPJobID, UserSerialNo, UserName, ComputerName, IPAddress, Hostname, MACAddress,
    StartTime, EventTime, EndTime, DocumentName, Pages, PaperName, PaperSize, Color, Duplex, Copies, PrinterName,
    PortName, Application, OS, Header, Footer, WaterMark, DHI, EventID, PagesCurrent, ApproverName,
    SoftwareVersion, SettingVersion, LocalLog, Description) VALUES
  (1, 1, 'U0001', 'tanaka', 'PC01', '127.0.0.1', 'pc01', '00-00-00-00-00-01', '2024-04-01 09:00:00',
   '2024-04-01 09:05:07', '2024-04-01 09:06:00', 'Quarterly report, draft', 12, 'A4', 'A4', '2', '3', 1, 'Printer1',
   'LPT1', 'Word', 'Windows', '1', '0', '1', '0', 1, 12, 'tanaka', '1.0', '1.0', '1', ''),
  (2, 2, 'U0001', 'tanaka', 'PC01', '127.0.0.1', 'pc01', '00-00-00-00-00-01', '2024-04-02 14:30:00',
   '2024-04-02 14:31:10', '2024-04-02 14:32:00', 'Invoice 42', 2, 'A4', 'A4', '1', '1', 2, 'Printer1',
   'LPT1', 'Excel', 'Windows', '0', '0', '0', '0', 2, 14, 'tanaka', '1.0', '1.0', '0', '');
