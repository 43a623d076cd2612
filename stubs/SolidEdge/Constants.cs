// Stand-in for the constant enumerations of the Solid Edge type libraries (SolidEdgeConstants,
// SolidEdgeFramework, SolidEdgeFrameworkSupport, SolidEdgeDraft) that the tools use. The numeric
// values are the stand-in's own; the document files name the members by name.
namespace SolidEdgeConstants_VALRETIA
{
    /// <summary>Unit type asked of UnitsOfMeasure.</summary>
    public enum UnitTypeConstants
    {
        igUnitDistance = 1,
        igUnitAngle = 10,
    }

    /// <summary>
    /// Precision of UnitsOfMeasure.FormatUnit: igDistancePrecisionOne .. SevenDec give that many
    /// decimals always (0 .. 7), igMaximum..FractionalDigits give at most that many (trailing
    /// zeros dropped).
    /// </summary>
    public enum DistancePrecisionConstants
    {
        igDistancePrecisionOne = 100,
        igDistancePrecisionOneDec = 101,
        igDistancePrecisionTwoDec = 102,
        igDistancePrecisionThreeDec = 103,
        igDistancePrecisionFourDec = 104,
        igDistancePrecisionFiveDec = 105,
        igDistancePrecisionSixDec = 106,
        igDistancePrecisionSevenDec = 107,
        igMaximumZeroFractionalDigits = 200,
        igMaximumOneFractionalDigits = 201,
        igMaximumTwoFractionalDigits = 202,
        igMaximumThreeFractionalDigits = 203,
        igMaximumFourFractionalDigits = 204,
        igMaximumFiveFractionalDigits = 205,
        igMaximumSixFractionalDigits = 206,
        igMaximumSevenFractionalDigits = 207,
    }

    /// <summary>Which variables Variables.Query returns.</summary>
    public enum VariableVarType
    {
        /// <summary>Dimensions only.</summary>
        seOnlyDimensionVariables = 1,
        /// <summary>Dimensions and the document's own (relationship) variables.</summary>
        seDimensionAndRelationshipVariables = 2,
    }
}

namespace SolidEdgeConstant_VALRETIA
{
    /// <summary>Type of an attribute in an attribute set.</summary>
    public enum AttributeTypeConstants
    {
        seInteger = 1,
        seDouble = 2,
        seBoolean = 3,
        seStringUnicode = 4,
    }
}

namespace SolidEdgeFramework_VALRETIA
{
    public enum DocumentTypeConstants
    {
        igUnknownDocument = 0,
        igPartDocument = 1,
        igDraftDocument = 2,
    }

    /// <summary>Global parameters read with Application.GetGlobalParameter.</summary>
    public enum ApplicationGlobalConstants
    {
        /// <summary>Folder of the standard files (setting VALRETIA_SE_STDFILES).</summary>
        igStandardFilesDirectory = 1,
        /// <summary>The fits table file (setting VALRETIA_SE_FITSFILE, else SEClasses.txt in the standard files folder).</summary>
        seGlobalStringSystemClasses = 2,
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimTypeConstants
    {
        igDimLinearStraight = 1,
        igDimDistance = 2,
        igDimDistanceInFeet = 3,
        igDimRadial = 4,
        igDimDiametric = 5,
        igDimAngular = 6,
        igDimOrdinateXAxis = 7,
        igDimOrdinateYAxis = 8,
        igDimTangentArc = 9,
        igDimInterior = 10,
        igDimRoundHole = 11,
        igDimDeleted = 12,
    }

    public enum DimStatusConstants
    {
        igDimStatusDriving = 1,
        igDimStatusDriven = 2,
        igDimStatusMissingTarget = 3,
        igDimStatusRefused = 4,
        igDimStatusEuclidError = 5,
    }

    /// <summary>How the value of a dimension is shown (nominal, with tolerance, class fit, ...).</summary>
    public enum DimDispTypeConstants
    {
        igNone = 0,
        igNominal = 1,
        igBasic = 2,
        igReference = 3,
        igBlank = 4,
        igTolerance = 5,
        igLimits = 6,
        igUnitTolerance = 7,
        igClassfit = 8,
        igClassAndTolerance = 9,
        igClassAndLimits = 10,
        igHoleShaft = 11,
        igHoleShaftAndToleranecs = 12,
        igHoleShaftTolerancesOnly = 13,
        igFraction = 14,
    }

    public enum TextPlacementTypeConstants
    {
        igTextPlacementFree = 0,
        igTextPlacementOnBox = 1,
    }
}

namespace SolidEdgeDraft_VALRETIA
{
    public enum SheetSectionTypeConstants
    {
        igWorkingSection = 0,
        igBackgroundSection = 1,
    }
}
