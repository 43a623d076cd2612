// Example of the Solid Edge helper library: opens a part document with the Solid Edge stand-in
// and prints what SEDimInfo/SEDimTolInfo read from each of its dimensions.
// Usage: SolidEdgeBasicExample.exe [part file]   (default: 003_SyvoVel/tests/data/Welle.par)
using System;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SolidEdge.Basic;

namespace SolidEdgeBasicExample
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            Application app = new Application();
            PartDocument part = (PartDocument)app.Documents.Open(args.Length > 0 ? args[0] : "003_SyvoVel/tests/data/Welle.par");

            object classesFile = "";
            app.GetGlobalParameter(ApplicationGlobalConstants.seGlobalStringSystemClasses, ref classesFile);
            SEDimTolInfo.SEClassesFile = classesFile.ToString();
            Console.WriteLine("Fits table: " + SEDimTolInfo.SEClassesFile);

            Variables variables = (Variables)part.Variables;
            foreach (object variable in variables.Query("*", null, SolidEdgeConstants_VALRETIA.VariableVarType.seDimensionAndRelationshipVariables, false))
            {
                if (!(variable is Dimension dimension)) continue;
                SEDimTolInfo info = new SEDimTolInfo(dimension, true, SEDimTolInfo.ToleranceClassReadMode.ReadOriginal);
                Console.WriteLine("{0}: value {1} (shown {2}), class '{3}', deviations {4} / {5}, limits {6} / {7}",
                    info.Name, info.Value, info.DimValueDisplayed, info.Class,
                    info.UpperTolString, info.LowerTolString, info.UpperLimitString, info.LowerLimitString);
            }
        }
    }
}
