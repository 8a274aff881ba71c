// Stand-in for Veldevik.Scripter.ScriptSource (Veldevik library): the files, references and
// reference search folders of a script.
using System.Collections.Generic;

namespace Veldevik.Scripter
{
    public class ScriptSource
    {
        private readonly ScriptRun owner;

        internal ScriptSource(ScriptRun owner)
        {
            this.owner = owner;
            Files = new List<string>();
            References = new List<string>();
            SearchPaths = new List<string>();
        }

        /// <summary>Paths of the source files.</summary>
        public IList<string> Files { get; private set; }

        /// <summary>Assembly names or paths the script refers to.</summary>
        public IList<string> References { get; private set; }

        /// <summary>Folders where references given by name are looked for.</summary>
        public IList<string> SearchPaths { get; private set; }

        /// <summary>Forgets the files, references and folders; the script must be compiled anew.</summary>
        public void Reset()
        {
            Files.Clear();
            References.Clear();
            SearchPaths.Clear();
            owner.Invalidate();
        }
    }
}
