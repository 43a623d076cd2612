// Stand-in for SolidEdgePart: the part document, whose dimensions are reached through its
// Variables.
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    public class PartDocument : SolidEdgeDocument
    {
        internal readonly List<Dimension> DimensionList = new List<Dimension>();

        public PartDocument(Application application) : base(application) { }

        public override DocumentTypeConstants Type { get { return DocumentTypeConstants.igPartDocument; } }

        internal override IEnumerable<Dimension> AllDimensions { get { return DimensionList.ToArray(); } }

        /// <summary>Stand-in: adds a dimension to the part (as modelling would).</summary>
        public Dimension AddDimension(string Name, double Value)
        {
            Dimension d = new Dimension(App) { Name = Name, Value = Value };
            d.Owner = DimensionList;
            DimensionList.Add(d);
            return d;
        }
    }
}
