/*
 * Partial class that adds two private string-to-string dictionaries to a help provider.
 */
using System.Collections.Generic;

namespace Cynera.Ra2CodeAnalysis
{
    public partial class RulesHelpProvider : WpfRa2YrEditXPCompactible.RulesHelpProvider, IHelpProvider
    {
        /// <summary>
        /// Both fields stay null until assigned, since neither has an initializer.
        /// </summary>
        private Dictionary<string, string> RulesTypes;
        private Dictionary<string, string> RulesHelp;
    }
}
