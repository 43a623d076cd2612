// Stand-in for the COM reference counting of Solid Edge's objects. The tools release host objects
// with Marshal.ReleaseComObject / FinalReleaseComObject, which under Mono throw for every object
// that is not a COM object. The static constructor of ComStandIn patches both methods with
// Lib.Harmony: a stand-in object is accepted (its count goes down, the count left is returned),
// every other object goes on to the original method.
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using HarmonyLib;

namespace SolidEdgeStandIn
{
    /// <summary>Base class of every stand-in object of the Solid Edge object model.</summary>
    public abstract class ComStandIn
    {
        private static readonly object PatchLock = new object();
        private static bool m_Patched;

        /// <summary>References the "COM" side holds; ReleaseComObject counts it down.</summary>
        private int m_RefCount = 1;

        static ComStandIn()
        {
            EnsurePatched();
        }

        /// <summary>Installs the patches once (the static constructor calls it).</summary>
        public static void EnsurePatched()
        {
            lock (PatchLock)
            {
                if (m_Patched) return;
                m_Patched = true;
                var harmony = new Harmony("valretia.standin.comrelease");
                harmony.Patch(typeof(Marshal).GetMethod(nameof(Marshal.ReleaseComObject), new[] { typeof(object) }),
                    prefix: new HarmonyMethod(typeof(ComStandIn).GetMethod(nameof(ReleasePrefix), BindingFlags.NonPublic | BindingFlags.Static)));
                harmony.Patch(typeof(Marshal).GetMethod(nameof(Marshal.FinalReleaseComObject), new[] { typeof(object) }),
                    prefix: new HarmonyMethod(typeof(ComStandIn).GetMethod(nameof(FinalReleasePrefix), BindingFlags.NonPublic | BindingFlags.Static)));
            }
        }

        /// <summary>Adds a reference, as handing the object out again would.</summary>
        internal void AddRef() { m_RefCount++; }

        /// <summary>References still held (what the next release would count down from).</summary>
        public int StandInRefCount { get { return m_RefCount; } }

        private static bool ReleasePrefix(object o, ref int __result)
        {
            if (o is ComStandIn standIn)
            {
                if (standIn.m_RefCount > 0) standIn.m_RefCount--;
                __result = standIn.m_RefCount;
                return false;
            }
            return true;
        }

        private static bool FinalReleasePrefix(object o, ref int __result)
        {
            if (o is ComStandIn standIn)
            {
                standIn.m_RefCount = 0;
                __result = 0;
                return false;
            }
            return true;
        }
    }
}

namespace SolidEdgeStandIn
{
    /// <summary>
    /// Base of the objects of the Solid Edge stand-in: each belongs to one application.
    /// </summary>
    public abstract class SEObject : ComStandIn
    {
        private SolidEdgeFramework_VALRETIA.Application m_Application;

        protected SEObject(SolidEdgeFramework_VALRETIA.Application application)
        {
            m_Application = application;
        }

        public virtual SolidEdgeFramework_VALRETIA.Application Application
        {
            get { return m_Application; }
        }

        /// <summary>The application without counting a reference (for the stand-in's own use).</summary>
        internal SolidEdgeFramework_VALRETIA.Application App
        {
            get { return m_Application; }
            set { m_Application = value; }
        }
    }
}
