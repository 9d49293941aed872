namespace JoinNow
{
    /// <summary>Names of the environment's Config settings; the name is the stored value's name.</summary>
    public enum RegSettingKey
    {
        TempPath,
        BlockSize,
        TimeOut,
        ValidateFilesAfterUpload,
        AskForCheckOutFile,
        UseJoinNowTempAsCachePath,
        DornenoWebLocation,
        ServerLocation,
        ErrorLogFile,
        CheckOutByDefault,
        OutLookDoc,
        GWUseMime,
    }

    public static class Shell
    {
        /// <summary>Result of a file transfer; Success is ODMA's "download OK" (0).</summary>
        public enum TransferStatus
        {
            Success = 0,
            DownloadError = -1,
            FileAlreadyOpen = -2,
        }
    }

    /// <summary>The environments found in the settings.</summary>
    public class EnvironmentCollection : System.Collections.Generic.List<JoinNowEnvironment>
    {
    }
}
