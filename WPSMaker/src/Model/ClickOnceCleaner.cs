/*
 * Detects and removes ClickOnce installations of this application for the current user.
 * GetClickOnceUninstallInfos scans the per-user Uninstall registry key for entries that have a
 * fixed display name, a fixed publisher and a rundll32 uninstall command.
 * CheckIsClickOnceInstalled reports whether any such entry exists. UninstallClickOnceInstallations
 * hands each entry's uninstall argument to the ClickOnce deployment service, then scans again to
 * confirm.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Win32;
using System.Deployment.Application;

namespace WPSMaker.Model {
    static class ClickOnceCleaner {
        public static bool CheckIsClickOnceInstalled() {
            return GetClickOnceUninstallInfos().Any();
        }

        public static bool UninstallClickOnceInstallations() {
            bool success = true;
            foreach (var info in GetClickOnceUninstallInfos()) {
                try {
                    var service = new DeploymentServiceCom();
                    // Strips the fixed rundll32 command prefix, so only the rest of the uninstall
                    // command is passed to the deployment service; a string shorter than the
                    // prefix throws here and counts as a failure.
                    service.MaintainSubscription(info.UninstallString.Substring("rundll32.exe dfshim.dll,ShArpMaintain ".Length));
                } catch (Exception) {
                    success = false;

                }
            }
            // The rescan also decides the result: if any matching entry remains after the loop,
            // the method returns false even when no call threw.
            if (CheckIsClickOnceInstalled()) {
                success = false;
            }

            return success;
        }

        private static IEnumerable<ClickOnceUninstallInfo> GetClickOnceUninstallInfos() {
            List<ClickOnceUninstallInfo> uninstallInfos = new List<ClickOnceUninstallInfo>();
            try {
                // Any exception during the scan, such as a missing key, ends it, and the entries
                // collected up to that point are returned.
                using (var parentKey = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Uninstall")) {
                    foreach (var key in parentKey.GetSubKeyNames()) {
                        using (var subKey = parentKey.OpenSubKey(key)) {
                            var displayName = subKey.GetValue("DisplayName") as string;
                            var displayVersion = subKey.GetValue("DisplayVersion") as string;
                            var publisher = subKey.GetValue("Publisher") as string;
                            var uninstallString = subKey.GetValue("UninstallString") as string;

                            if (displayName != null && displayName == "WPS Maker" && publisher != null && publisher == "Pelletia GmbH International" && uninstallString.StartsWith("rundll32.exe")) {
                                uninstallInfos.Add(new ClickOnceUninstallInfo() {
                                    DisplayName = displayName,
                                    DisplayVersion = displayVersion,
                                    Publisher = publisher,
                                    UninstallString = uninstallString
                                });
                            }
                        }
                    }
                }
            } catch (Exception) {
                // unhandled
            }


            return uninstallInfos;
        }

        private struct ClickOnceUninstallInfo {
            public string DisplayName { get; set; }
            public string DisplayVersion { get; set; }
            public string Publisher { get; set; }
            public string UninstallString { get; set; }
        }
    }
}
