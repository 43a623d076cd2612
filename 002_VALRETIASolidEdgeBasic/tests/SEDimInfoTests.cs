/*
 * Exercises SEDimInfo and SEDimTolInfo on in-memory dimension objects. Each test builds a
 * Dimension with a value in metres or radians, wraps it, and checks the millimetre or degree value
 * and the formatted strings. Formatting and the fits-table path live in static members, so the
 * constructor sets each of them before every test. xUnit creates a new instance per test, so a
 * test that changes ValueDecimals or ShowTrailingZeros leaves no trace in the next one. Fit
 * classes are looked up in a small tab-separated table in a fresh temporary folder, which Dispose
 * removes again.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using Xunit;

namespace VALRETIA.SolidEdge.Basic.Tests
{
    // One class: SEDimInfo / SEDimTolInfo keep their settings in static members.
    public class SEDimInfoTests : IDisposable
    {
        /// <summary>
        /// Each test gets its own application object, so dimensions and documents don't carry over
        /// between tests.
        /// </summary>
        private readonly Application _app = new Application();
        /// <summary>
        /// The random suffix keeps overlapping runs from sharing or deleting each other's folder.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "sebasic_" + Guid.NewGuid().ToString("N"));

        public SEDimInfoTests()
        {
            // The expected strings use a point as decimal separator, and fixing the culture keeps
            // them independent of the machine's regional settings.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            Directory.CreateDirectory(_dir);
            SEDimInfo.ValueDecimals = 2;
            SEDimInfo.ShowTrailingZeros = true;
            SEDimTolInfo.ToleranceDecimals = 3;
            SEDimTolInfo.LimitDecimals = 3;
            SEDimTolInfo.ProcessUnitTolerances = true;
            // The table must exist before any SEDimTolInfo is built, because the fit tests resolve
            // H7 and g6 from this file.
            SEDimTolInfo.SEClassesFile = WriteFitsTable();
        }

        public void Dispose()
        {
            // The recursive delete removes the fits table and any draft file a test wrote.
            Directory.Delete(_dir, true);
        }

        /// <summary>A small fits table: two size bands (10..18, 18..30 mm), upper row then lower row.</summary>
        private string WriteFitsTable()
        {
            string file = Path.Combine(_dir, "SEClasses.txt");
            // The header row names the unit and the classes, and each band then has two rows with
            // the same size range: first the upper deviations, then the lower ones. Example: 12 mm
            // with g6 falls into 10~18 and reads -0.006 above and -0.017 below.
            File.WriteAllText(file,
                "mm\tH7\tg6\n" +
                "10~18\t+0.018\t-0.006\n" +
                "10~18\t0\t-0.017\n" +
                "18~30\t+0.021\t-0.007\n" +
                "18~30\t0\t-0.020\n");
            return file;
        }

        private Dimension NewDim(double value, DimDispTypeConstants displayType)
        {
            // The value is in model units, metres for lengths and radians for angles, so 0.025
            // becomes 25 mm in the wrappers.
            return new Dimension(_app) { Name = "D1", Value = value, DisplayType = displayType };
        }

        [Fact]
        public void DraftDimensionsAreReadWithClassesFileFromTheApplication()
        {
            // As the fits table tool reads a sheet: fits file from the application (the shipped table,
            // found in the standard files folder), then each dimension.
            string draft = Path.Combine(_dir, "table.dft");
            File.WriteAllText(draft,
                "[Document]\nType=Draft\n[Sheet]\nName=Sheet1\nActive=1\n" +
                "[Dimension]\nName=V1\nType=igDimDiametric\nDisplayType=igClassfit\nValue=0.04\nClass=F7\nStandardFit=1\n" +
                "[Dimension]\nName=V2\nType=igDimDistance\nDisplayType=igNominal\nValue=0.05\n");
            // The shipped fits table is found through this setting, so it points at the data
            // folder next to the test assembly; the finally block clears it so later tests don't
            // inherit it.
            Environment.SetEnvironmentVariable(Application.StdFilesSetting, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"));
            try
            {
                DraftDocument doc = (DraftDocument)_app.Documents.Open(draft);
                object classesFile = null;
                // The application returns the path of its system classes file, which replaces the
                // small table set in the constructor.
                _app.GetGlobalParameter(ApplicationGlobalConstants.seGlobalStringSystemClasses, ref classesFile);
                SEDimTolInfo.SEClassesFile = classesFile.ToString();

                Dimensions dims = doc.ActiveSheet.Dimensions;
                SEDimTolInfo fit = new SEDimTolInfo(dims.Item(1), true, SEDimTolInfo.ToleranceClassReadMode.ReadOriginal);
                SEDimTolInfo plain = new SEDimTolInfo(dims.Item(2), true, SEDimTolInfo.ToleranceClassReadMode.ReadOriginal);

                // V1 is 0.04 m with class F7, so it shows 40.00 with two decimals and deviations
                // +0.050 and +0.025 from the shipped table, giving limits 40 + 0.050 = 40.050 and
                // 40 + 0.025 = 40.025.
                Assert.Equal("V1 40.00 F7 +0.050 +0.025 40.050 40.025",
                    string.Join(" ", fit.Name, fit.DimValueString, fit.Class, fit.UpperTolString, fit.LowerTolString, fit.UpperLimitString, fit.LowerLimitString));
                Assert.True(fit.ValidDisplayedValue);
                // A nominal-only dimension has neither class nor tolerance, and its tolerance
                // strings come back empty rather than "?".
                Assert.False(plain.HasClass || plain.HasTolerance);
                Assert.Equal("", plain.UpperTolString);
            }
            finally
            {
                Environment.SetEnvironmentVariable(Application.StdFilesSetting, null);
            }
        }

        [Fact]
        public void SEDimInfoConvertsRoundsAndFormats()
        {
            // The stray last digit of 0.025000000000000004 must vanish in the conversion, so Value
            // compares exactly equal to 25.0.
            SEDimInfo length = new SEDimInfo(NewDim(0.025000000000000004, DimDispTypeConstants.igNominal));
            Dimension angularDim = NewDim(Math.PI / 2, DimDispTypeConstants.igNominal);
            // Only the angular type switches to degrees: π/2 rad gives 90.0, while the ordinate
            // dimension below stays a length of 25 mm.
            angularDim.DimensionType = DimTypeConstants.igDimAngular;
            SEDimInfo angular = new SEDimInfo(angularDim);
            Dimension ordinateDim = NewDim(0.025, DimDispTypeConstants.igNominal);
            ordinateDim.DimensionType = DimTypeConstants.igDimOrdinateXAxis;
            SEDimInfo ordinate = new SEDimInfo(ordinateDim);
            SEDimInfo fine = new SEDimInfo(NewDim(0.0123456789123, DimDispTypeConstants.igNominal));

            Assert.Equal(25.0, length.Value);
            Assert.True(angular.IsAngular);
            Assert.Equal(90.0, angular.Value);
            Assert.False(ordinate.IsAngular);
            Assert.Equal(25.0, ordinate.Value);
            // 0.0123456789123 m is 12.3456789123 mm, and the expected value keeps eight decimals,
            // 12.34567891.
            Assert.Equal(12.34567891, fine.Value);

            Assert.Equal("25.00", length.DimValueString);
            // Changing the static decimals takes effect on an existing instance, so the same value
            // now prints as 12.346.
            SEDimInfo.ValueDecimals = 3;
            Assert.Equal("12.346", fine.DimValueString);
            SEDimInfo.ShowTrailingZeros = false;
            // Without trailing zeros, 25.00 shortens to 25.
            Assert.Equal("25", length.DimValueString);
        }

        [Fact]
        public void SEDimInfoJoinsFractionDisplayText()
        {
            Dimension dim = NewDim(0.0127, DimDispTypeConstants.igFraction);
            dim.DisplayTexts.Add("1");
            dim.DisplayTexts.Add("2");

            // The two display texts join as numerator/denominator only when the second constructor
            // argument is true; with false the displayed value stays empty.
            Assert.Equal("1/2", new SEDimInfo(dim, true).DimValueDisplayed);
            Assert.Equal("", new SEDimInfo(dim, false).DimValueDisplayed);
        }

        [Fact]
        public void SEDimTolInfoPlainTolerance()
        {
            Dimension dim = NewDim(0.025, DimDispTypeConstants.igTolerance);
            dim.PrimaryUpperTolerance = "0.1";
            // The comma in "0,05" is accepted despite the en-US culture, and the unsigned lower
            // entry is shown as -0.050, giving limits 25 + 0.1 = 25.100 and 25 - 0.05 = 24.950.
            dim.PrimaryLowerTolerance = "0,05";

            SEDimTolInfo info = new SEDimTolInfo(dim, false);

            Assert.True(info.HasTolerance);
            Assert.False(info.HasClass);
            Assert.Equal(new[] { "+0.100", "-0.050", "25.100", "24.950" },
                new[] { info.UpperTolString, info.LowerTolString, info.UpperLimitString, info.LowerLimitString });
        }

        [Fact]
        public void SEDimTolInfoFitClassFromTable()
        {
            Dimension dim = NewDim(0.012, DimDispTypeConstants.igClassAndTolerance);
            // The standard fit flag and the tolerance symbol supply the class g6 that is looked up
            // in the table.
            dim.UseStandardLimitAndFitTolerance = true;
            dim.PrimaryToleranceSymbol = "g6";

            SEDimTolInfo info = new SEDimTolInfo(dim, false);

            Assert.True(info.HasClass);
            Assert.False(info.HasTolerance);
            Assert.Equal("g6", info.Class);
            // 12 mm lies in the 10~18 band, giving -0.006 and -0.017 and limits 11.994 and 11.983.
            // HasTolerance stays false because these values come from the class.
            Assert.Equal(new[] { "-0.006", "-0.017", "11.994", "11.983" },
                new[] { info.UpperTolString, info.LowerTolString, info.UpperLimitString, info.LowerLimitString });
        }

        [Fact]
        public void SEDimTolInfoSizeOutsideEveryBand()
        {
            Dimension dim = NewDim(0.05, DimDispTypeConstants.igClassfit);
            dim.UseStandardLimitAndFitTolerance = true;
            dim.PrimaryToleranceSymbol = "H7";

            SEDimTolInfo info = new SEDimTolInfo(dim, false);

            Assert.Equal("H7", info.Class);
            // 50 mm is beyond the table's last band (18~30), so the class is still reported but
            // every deviation and limit reads "?".
            Assert.Equal(new[] { "?", "?", "?", "?" },
                new[] { info.UpperTolString, info.LowerTolString, info.UpperLimitString, info.LowerLimitString });
        }

        [Fact]
        public void SEDimTolInfoHoleShaftClass()
        {
            Dimension dim = NewDim(0.02, DimDispTypeConstants.igHoleShaft);
            dim.HoleClassString = "H7";
            dim.ShaftClassString = "g6";

            // One hole/shaft dimension carries two classes, and the read mode chooses between
            // them: ReadOriginal yields the hole class H7, ReadEquivalent the shaft class g6.
            SEDimTolInfo hole = new SEDimTolInfo(dim, false, SEDimTolInfo.ToleranceClassReadMode.ReadOriginal);
            SEDimTolInfo shaft = new SEDimTolInfo(dim, false, SEDimTolInfo.ToleranceClassReadMode.ReadEquivalent);

            Assert.True(hole.HasHoleShaftClass);
            Assert.Equal("H7 +0.021 0.000", string.Join(" ", hole.Class, hole.UpperTolString, hole.LowerTolString));
            // 20 mm sits in 18~30, so H7 gives +0.021 and 0.000 and g6 gives -0.007 and -0.020,
            // making the shaft's lower limit 20 - 0.020 = 19.980.
            Assert.Equal("g6 -0.007 -0.020 19.980", string.Join(" ", shaft.Class, shaft.UpperTolString, shaft.LowerTolString, shaft.LowerLimitString));
        }
    }
}
