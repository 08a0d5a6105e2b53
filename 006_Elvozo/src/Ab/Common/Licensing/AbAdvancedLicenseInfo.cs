using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Security;

namespace Ab.Common.Licensing
{
    /// <summary>
    /// Contains more information about the current license (like whether the product is the professional version)
    /// </summary>
    public sealed class AbAdvancedLicenseInfo : AbLicenseInfo
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isStandAlone;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isProVersion;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int evaluationDuration;

        /// <summary>
        /// If this property returns true, then the license is stand alone license.
        /// When using stand alone licenses then for a specified license key (the one found in License.lxml)
        /// the same UsageCode will be always generated.
        /// The licenses are by default not stand alone. If a license is purchased, a stand alone license needs to be requested from support.
        /// </summary>
        public bool IsStandAlone
        {
            get { return isStandAlone; }
        }

        /// <summary>
        /// If this property returns true, then the license is use for the professional edition.
        /// </summary>
        public bool IsProVersion
        {
            get { return isProVersion; }
        }

        /// <summary>
        /// Returns how long the evaluation version should work.
        /// </summary>
        public int EvaluationDuration
        {
            get { return evaluationDuration; }
        }

        internal AbAdvancedLicenseInfo()
		{
        }

        /// <summary>
        /// For any license other than ExtendedLicense, IsStandAlone and IsProVersion stay false and
        /// EvaluationDuration stays 0.
        /// </summary>
        internal AbAdvancedLicenseInfo(LicenseBase aboLicense)
            : base(aboLicense)
        {
            if (!(aboLicense is ExtendedLicense abolicenseEx))
                return;
            isStandAlone = abolicenseEx.IsStandAlone;
            isProVersion = abolicenseEx.IsPro;
            evaluationDuration = abolicenseEx.Duration;
        }
    }
}
