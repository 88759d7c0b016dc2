// Stand-in for attaching to a running FEMAP session: under Mono, GetObject with no path fails ("Cannot
// create ActiveX component"). This standard module in the global namespace is found before
// Microsoft.VisualBasic's Interaction, so GetObject(, "femap.model") reaches it unchanged.
using Microsoft.VisualBasic.CompilerServices;

[StandardModule]
public sealed class Interaction
{
    public static object GetObject(string PathName = null, string Class = null) =>
        string.Equals(Class, "femap.model", System.StringComparison.OrdinalIgnoreCase)
            ? femap.model.Attach()
            : Microsoft.VisualBasic.Interaction.GetObject(PathName, Class);
}
