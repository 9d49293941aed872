// Stand-in for the document server (runs on this machine only): the web methods of the scanner
// program. The blank-page thresholds are the lines "BlankPageComplexity=N" and
// "BlankPageComplexityColor=N" of STORE/settings.txt (100 when missing).
using System.ServiceModel;

namespace DocumentServerStandIn
{
    public partial interface IDornenoDirect
    {
        [OperationContract(Action = Ns + "GetBlankPageComplexity")]
        [return: MessageParameter(Name = "GetBlankPageComplexityResult")]
        int GetBlankPageComplexity();

        [OperationContract(Action = Ns + "GetBlankPageComplexityColor")]
        [return: MessageParameter(Name = "GetBlankPageComplexityColorResult")]
        int GetBlankPageComplexityColor();
    }

    public sealed partial class DornenoDirect
    {
        int Threshold(string name) => int.TryParse(store.Setting(name), out int value) ? value : 100;

        public int GetBlankPageComplexity() => Threshold("BlankPageComplexity");

        public int GetBlankPageComplexityColor() => Threshold("BlankPageComplexityColor");
    }
}
