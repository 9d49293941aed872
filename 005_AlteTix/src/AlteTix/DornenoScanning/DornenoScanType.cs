namespace DornenoScanning
{
	/// <summary>
	/// What a scan session makes: DSImageBatch writes the pages of one feeder run as one
	/// multi-page TIFF.
	/// </summary>
	public enum DornenoScanType
	{
		DSImageBatch
	}
}
