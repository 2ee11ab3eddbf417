/*
 * Checks configurations of the eAC_370 control type at service start, through one shared instance.
 * Start casts each matching config to Config370 and logs a warning when it has no web cash desks
 * or an empty or malformed URL. The Info line is logged only if at least one matching config
 * exists and none was flagged; otherwise Start returns without logging it and throws nothing for
 * invalid data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GDeclaration = GDta.GDeclaration;

namespace GWSDTAService370
{
    public class ApplicationComponent : GWSDTAService.IApplicationComponent
    {
        #region Constructor
        private static ApplicationComponent _instance = new ApplicationComponent();

        /// <summary>
        /// Private, so callers reach the instance only through GetInstance.
        /// </summary>
        private ApplicationComponent()
        {
        }

        public static GWSDTAService.IApplicationComponent GetInstance()
        {
            if (_instance == null)
                _instance = new ApplicationComponent();
            return _instance;
        }
        #endregion
        #region IApplicationComponent Members
        public void Start(IEnumerable<GDta.GDTAPersist.Config> configs, GWSDTAService.Database db, GWSDTAService.ILogger logger)
        {
            bool isFound = false;
            // Once set, this stays true, so one bad config suppresses the Info line even when
            // others are valid.
            bool invalidConfig = false;

            foreach (GDta.GDTAPersist.Config config in configs)
            {
                if (config.ACType == (GDeclaration.EControlType.eAC_370))
                {
                    isFound = true;
                    // A config tagged eAC_370 that is not a Config370 throws InvalidCastException
                    // here.
                    GDta.GDTAPersist.Config370 config370 = (GDta.GDTAPersist.Config370)config;

                    if (!config370.WebCashDesks.Any())
                    {
                        logger.Trace(GWSDTAService.LogLevel.Warning,
                            $"Application_Start: [370] No webCashDesk found (CompanyCode={config.CompanyCode})");
                        invalidConfig = true;
                    }

                    // This check is separate from the cash desk check, so one config can log two
                    // warnings; RelativeOrAbsolute also accepts relative strings such as
                    // "api/cash".
                    if (string.IsNullOrEmpty(config370.Url) || !Uri.IsWellFormedUriString(config370.Url, UriKind.RelativeOrAbsolute))
                    {
                        logger.Trace(GWSDTAService.LogLevel.Warning,
                            $"Application_Start: [370] Invalid URL (CompanyCode={config.CompanyCode}, URL='{config370.Url}')");
                        invalidConfig = true;
                    }
                }
            }

            if (isFound && !invalidConfig)
            {
                logger.Trace(GWSDTAService.LogLevel.Info, $"Application_Start: [370] System initialized");
            }
        }

        #endregion
    }
}
