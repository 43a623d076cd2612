// Stand-in for the Solid Edge utility libraries RefSymUtils, CollSymUtils and GridUtils that the
// DimEd tool (005) imports. No member of them is called yet: each namespace holds one marker
// class only; add the members a caller needs here.
namespace RefSymUtils_VALRETIA
{
    public static class RefSymUtilsLibrary { }
}

namespace CollSymUtils_VALRETIA
{
    public static class CollSymUtilsLibrary { }
}

namespace GridUtils_VALRETIA
{
    public static class GridUtilsLibrary { }
}
