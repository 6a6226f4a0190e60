// Stand-in for the peak-picking ("Distiller") COM library that Service creates through
// `Imports mdroapi`: the classes, members and enumerations the service calls, nothing more.
// There is no licence to be had here: AgentMgr.Register and AgentMgr.Probe always refuse, so the
// service's TestForDistiller reports no licence and Distiller tasks are refused (Error 9014).
// Every call that would need a licensed session (opening data, peak picking, projects) refuses
// the same way. The enumeration values mirror the Short constants in Service's modGlobal.vb.
using System;
using System.Runtime.InteropServices;

namespace mdroapi
{
    public enum mdroScanType_e { mdroScanTypeMS = 0 }
    public enum mdroPeakListFormat_e { mdroPeakListFormatMGF = 0, mdroPeakListFormatComprehensive = 1, mdroPeakListFormatDTA = 2, mdroPeakListFormatMZData = 3 }
    public enum mdroUnits_e { mdroUnitsScanNumber = 0, mdroUnitsSeconds = 3, mdroUnitsMinutes = 4 }
    public enum mdroMassType_e { mdroMassTypeMZ = 0, mdroMassTypeMHPlusNeg = 1, mdroMassTypeMr = 2 }
    public enum mdroProcessingStatus_e { mdroProcessingStatusUnknown = -1, mdroProcessingStatusInProgress = 0, mdroProcessingStatusCompleted = 1, mdroProcessingStatusCancelled = 2, mdroProcessingStatusError = 3 }
    public enum mdroProjectType_e { mdroProjectTypeArchive = 0 }
    public enum mdroProjectStreamAccess_e { mdroProjectStmReadOnly = 1, mdroProjectStmWriteOnly = 2 }
    public enum mdroProjectStm_e { mdroProjectStmProcOpts = 0, mdroProjectStmPeakLists = 1, mdroProjectStmSearchStatus = 2, mdroProjectStmRover = 4 }
    public enum mdroProjectOpenMode_e { mdroProjectAutoTryOpen = 0 }
    public enum mdroProjectCtlrId_e { mdroProjectCtlrIdNone = 0, mdroProjectCtlrIdDaemon = 1, mdroProjectCtlrIdRover = 2 }

    static class Licence
    {
        // E_ACCESSDENIED: no licence token is ever accepted
        public static Exception Refused()
        {
            return new COMException("No valid product licence: the licence was refused", unchecked((int)0x80070005));
        }
    }

    public class AgentMgr
    {
        readonly string context = Guid.NewGuid().ToString("N");
        public string Context { get { return context; } }
        public void Register(string token) { throw Licence.Refused(); }
        public void Probe(int flags) { throw Licence.Refused(); }
    }

    public class DistillerFeatures { public int MaxThreads { get; set; } }

    public class Distiller
    {
        public object Version { get { return new object[] { 2, 5, 0 }; } }
        public AgentMgr Session { get; set; }
        public ProcessingOptions ProcessingOptions { get; set; }
        public DistillerFeatures Features { get; set; }
        public PeakListCollection CreatePeakLists(ScanCollection scans) { throw Licence.Refused(); }
    }

    public class ProcessingOptions
    {
        public void LoadFromFile(string path) { throw Licence.Refused(); }
        public void SaveToStream(MDROProjectIOStream stream) { throw Licence.Refused(); }
    }

    public class DataSourceParams
    {
        public mdroScanType_e ScanType { get; set; }
        public bool IsCentroided { get; set; }
    }

    public class Scan
    {
        public int Id { get; set; }
        public object this[short property] { get { throw Licence.Refused(); } }
    }

    public class ScanCollection
    {
        public int Count { get { return 0; } }
        public Scan this[int index] { get { throw Licence.Refused(); } }
        public ScanCollection Subset(int first, int last) { throw Licence.Refused(); }
    }

    public class DataSourceCollection
    {
        public AgentMgr Session { get; set; }
        public ScanCollection Scans { get { throw Licence.Refused(); } }
        public int GetSampleCount(int format, string path) { throw Licence.Refused(); }
        public object GetSampleInfo(int format, string path, short sample) { throw Licence.Refused(); }
        public void Open(int format, string path, short sample, DataSourceParams parameters = null) { throw Licence.Refused(); }
        public void CloseAll() { }
    }

    public class PeakListFormatOptions
    {
        public mdroPeakListFormat_e Format { get; set; }
        public bool ProcessingOptionsHeader { get; set; }
        public mdroUnits_e TitleTimeUnits { get; set; }
        public bool TitleIncludeScanLabel { get; set; }
        public bool TitleIncludeDataSourceName { get; set; }
        public bool TitlePrefixPeakListNumber { get; set; }
        public mdroMassType_e PeptideIonsMassType { get; set; }
        public mdroMassType_e FragmentIonsMassType { get; set; }
        public bool SeparateMultiPrecursorCharges { get; set; }
        public bool AddMGFScansParameter { get; set; }
        public bool DechargeFragmentIons { get; set; }
        public bool AddMGFRawScansParameter { get; set; }
        public bool MGFUserParams { get; set; }
        public bool MGFSeparateRawFileParams { get; set; }
        public bool UseSNRatioAsIntensity { get; set; }
        public bool SinglePrecursorMZ { get; set; }
    }

    public class PeakListCollection
    {
        public mdroProcessingStatus_e Status { get { return mdroProcessingStatus_e.mdroProcessingStatusError; } }
        public int Count { get { return 0; } }
        public ProcessingOptions ProcessingOptions { get; set; }
        public void CancelProcessing() { }
        public string GetLastError() { return "No valid product licence"; }
        public void ExportPeakLists(object stream, PeakListFormatOptions options) { throw Licence.Refused(); }
        public void SaveToStream(MDROProjectIOStream stream) { throw Licence.Refused(); }
        public object[] MergeFormattedPeakData(PeakListFormatOptions options) { throw Licence.Refused(); }
    }

    public class MDROProjectIOStream { public void Close() { } }

    public class MDROProject
    {
        public mdroProjectCtlrId_e ControllerId { get { return mdroProjectCtlrId_e.mdroProjectCtlrIdNone; } }
        public MDROProjectIOStream OpenStream(mdroProjectStreamAccess_e access, mdroProjectStm_e stream) { throw Licence.Refused(); }
        public void AcquireControl() { throw Licence.Refused(); }
        public void Save() { throw Licence.Refused(); }
        public void Close() { }
    }

    public class MDROProjectManager
    {
        public AgentMgr Session { get; set; }
        public MDROProject Create(string path, mdroProjectType_e type, DataSourceCollection sources) { throw Licence.Refused(); }
        public MDROProject Open(string path, mdroProjectOpenMode_e mode) { throw Licence.Refused(); }
    }

    public class MascotSearchStatus
    {
        public string TaskId { get; set; }
        public string Title { get; set; }
        public string Server { get; set; }
        public string ResultsFile { get; set; }
        public int ErrorCode { get; set; }
        public string StatusMsg { get; set; }
        public string SubmittedAt { get; set; }
    }

    public class MascotSearchStatusCollection
    {
        public void LoadFromStream(MDROProjectIOStream stream) { throw Licence.Refused(); }
        public MascotSearchStatus ItemByTaskId(string taskId) { throw Licence.Refused(); }
        public void Remove(MascotSearchStatus status) { throw Licence.Refused(); }
        public void Add(MascotSearchStatus status) { throw Licence.Refused(); }
        public void SaveToStream(MDROProjectIOStream stream) { throw Licence.Refused(); }
    }
}
