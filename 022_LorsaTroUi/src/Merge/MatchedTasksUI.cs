using System.ComponentModel;
using QDAPI.EstimateData;

namespace LorsaTro.Ui
{
    /// <summary>
    /// One pair of tasks matched by the merge of estimates (source task, destination task), as the results
    /// window lists it.
    /// </summary>
    public class MatchedTasksUI
    {
        private readonly BoQRow _source;
        private readonly BoQRow _destination;

        public MatchedTasksUI((BoQRow, BoQRow) matchedTasks)
        {
            _source = matchedTasks.Item1;
            _destination = matchedTasks.Item2;
        }

        [DisplayName("Source item")]
        public string SourceLabel => _source.BOQLabel;

        [DisplayName("Source description")]
        public string SourceDescription => _source.BOQDescription;

        [DisplayName("Destination item")]
        public string DestinationLabel => _destination.BOQLabel;

        [DisplayName("Destination description")]
        public string DestinationDescription => _destination.BOQDescription;
    }
}
