/*
 * Plain mutable class holding four public settings values.
 */
using System;

public class JSON_Config
{
    /// <summary>
    /// Unassigned, this stays Guid.Empty.
    /// </summary>
    public Guid installId;
    public bool closeWindowsAfterConnect;
    public bool useDefaultScanner;
    public string defaultScannerName;
}
