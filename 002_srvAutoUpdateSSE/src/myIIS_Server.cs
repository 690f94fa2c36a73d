/*
 * Wraps one IIS ServerManager to create or reuse a site, application pools and applications,
 * adjust ISAPI/CGI restrictions and handler settings, and start or stop sites and pools.
 * Configuration edits stay pending until SalvaConfiguracoes commits them. The methods depend on
 * call order. checkDefaultSite or createDefaultSite sets DefaultSite, and either pool check sets
 * AppPool. checkApplication, checkNewApp, checkISAPIModule and checkDefaultDocument read these
 * fields, so those calls must come first. Dispose releases the manager and belongs after the last
 * commit.
 */
using System;
using Microsoft.Web.Administration;

namespace srvAutoUpdateSSE
{
    public class myIIS_Server
    {
        /// <summary>
        /// Holds every pending edit made by the create and check methods until CommitChanges in
        /// SalvaConfiguracoes writes them.
        /// </summary>
        private ServerManager IIS;
        /// <summary>
        /// Null until checkDefaultSite finds a site or createDefaultSite adds one.
        /// </summary>
        private Site DefaultSite;
        /// <summary>
        /// The application methods assign each new application to this pool's name.
        /// </summary>
        private ApplicationPool AppPool;

        public myIIS_Server()
        {
            this.IIS = new ServerManager();
        }

        /// <summary>
        /// The class does not implement IDisposable, so callers must call this themselves to
        /// release the ServerManager.
        /// </summary>
        public void Dispose()
        {
            this.IIS.Dispose();
        }

        public bool checkDefaultSite(String siteName)
        {
            // A missing site leaves DefaultSite null, so createDefaultSite must run before any
            // application call.
            this.DefaultSite = this.IIS.Sites[siteName];

            if (this.DefaultSite == null)
                return false;

            return true;
        }

        public void createDefaultSite(string siteName, string sitePorta, string siteDir)
        {
            // Binding information has the form address:port:host. For port 8080 this gives
            // "*:8080:", meaning every address, that port and any host header.
            this.IIS.Sites.Add(siteName, "http", "*:" + sitePorta + ":", siteDir);
            // Reads the site back by name so DefaultSite refers to the newly added entry.
            this.DefaultSite = this.IIS.Sites[siteName];
        }

        public bool checkISAPIRestriction(string vDll, string vPath)
        {
            bool vFound = false;

            // This section belongs to applicationHost.config, so the changes apply to the whole
            // server rather than to one site.
            ConfigurationSection cgiSection = this.IIS.GetApplicationHostConfiguration().GetSection("system.webServer/security/isapiCgiRestriction");

            ConfigurationElementCollection cgiRestrictionCollection = cgiSection.GetCollection();
            // Only the listed ISAPI and CGI modules may run, server-wide.
            cgiRestrictionCollection.Attributes["notListedIsapisAllowed"].Value = false;
            cgiRestrictionCollection.Attributes["notListedCgisAllowed"].Value = false;

            // Every entry whose description equals vDll is set to allowed, so duplicates are all
            // enabled. The path is never compared or changed.
            foreach (ConfigurationElement cgiRestriction in cgiRestrictionCollection)
            {                
                if (Equals(cgiRestriction.Attributes["description"].Value, vDll))
                {
                    cgiRestriction.Attributes["allowed"].Value = true;
                    vFound = true;
                }
            }

            // Adds an allowed entry only when no description matched. The method returns true
            // either way.
            if (vFound == false)
            {
                ConfigurationElement addElement = cgiRestrictionCollection.CreateElement("add");
                addElement.Attributes["path"].Value = vPath;
                addElement.Attributes["allowed"].Value = true;
                addElement.Attributes["description"].Value = vDll;
                cgiRestrictionCollection.Add(addElement);
            }
            return true;
        }

        public bool checkISAPIModule()
        {
            bool vEncontrou = false;
            ConfigurationSection handlersSection = this.IIS.GetApplicationHostConfiguration().GetSection("system.webServer/handlers");
            ConfigurationElementCollection handlersCollection = handlersSection.GetCollection();
            
            // Looks for a server-level handler named exactly ISAPI-dll. Without one, the site's
            // handlers section is left untouched and false is returned.
            foreach (ConfigurationElement module in handlersCollection)
            {
                if (Equals(module.Attributes["name"].Value, "ISAPI-dll"))
                {
                    vEncontrou = true;
                }
            }

            if (vEncontrou == false)
                return false;

            // Switches to the DefaultSite's own web configuration, so DefaultSite must already be
            // set.
            handlersSection = this.IIS.GetWebConfiguration(DefaultSite.Name).GetSection("system.webServer/handlers");
            handlersSection.Attributes["AccessPolicy"].Value = "Read, Script, Execute";
            return true;
        }

        public bool checkApplicationPool(string poolName)
        {
            // Settings are applied only when the pool is created. An existing pool is reused with
            // its settings unchanged.
            if (this.IIS.ApplicationPools[poolName] == null)
            {
                this.AppPool = this.IIS.ApplicationPools.Add(poolName);
                this.AppPool.ManagedPipelineMode = ManagedPipelineMode.Integrated;
                // An empty runtime version means the pool loads no managed .NET runtime.
                this.AppPool.ManagedRuntimeVersion = "";
                this.AppPool.Enable32BitAppOnWin64 = true;
                this.AppPool.Recycling.DisallowOverlappingRotation = true;
                this.AppPool.Recycling.DisallowRotationOnConfigChange = false;
                // Zero periodic restart time and zero idle timeout turn off scheduled recycling
                // and idle shutdown.
                this.AppPool.Recycling.PeriodicRestart.Time = TimeSpan.Parse("00:00:00");
                this.AppPool.ProcessModel.LoadUserProfile = false;
                this.AppPool.ProcessModel.IdleTimeout = TimeSpan.Parse("00:00:00");
            }
            else
            {
                this.AppPool = this.IIS.ApplicationPools[poolName];
            }

            return this.AppPool != null;
        }

        public bool checkApplicationPoolASPNET(string poolName)
        {
            // Creates an integrated .NET 4 pool and leaves every other setting at the IIS
            // defaults.
            if (this.IIS.ApplicationPools[poolName] == null)
            {
                this.AppPool = this.IIS.ApplicationPools.Add(poolName);
                this.AppPool.ManagedPipelineMode = ManagedPipelineMode.Integrated;
                this.AppPool.ManagedRuntimeVersion = "v4.0";
            }
            else
            {
                this.AppPool = this.IIS.ApplicationPools[poolName];
            }

            return this.AppPool != null;
        }

        public Application checkApplication(String appName,String appPath, string userName, string password)
        {
            // Names become rooted paths, so "SSE" becomes "/SSE". An existing application is
            // returned as is, even if its path or pool differ.
            Application appSSE = this.DefaultSite.Applications["/" + appName];
            if (appSSE == null)
            {
                appSSE = this.DefaultSite.Applications.Add("/" + appName, appPath);                
                // Requires AppPool from an earlier pool check.
                appSSE.ApplicationPoolName = this.AppPool.Name;
                // userName must not be null because Trim is called on it. A blank name sets no
                // credentials.
                if (userName.Trim() != String.Empty)
                {
                    // Index 0 is the root virtual directory that Add created with appPath.
                    appSSE.VirtualDirectories[0].UserName = userName;
                    appSSE.VirtualDirectories[0].Password = password;                    
                }
            }
            
            return appSSE; 
        }

        public Application checkNewApp(String appName, String caminho)
        {
            // Behaves like checkApplication but never sets credentials.
            Application App = this.DefaultSite.Applications["/" + appName];
            if (App == null)
            {
                App = this.DefaultSite.Applications.Add("/" + appName, caminho);
                App.ApplicationPoolName = this.AppPool.Name;                
            }

            return App;
        }

        /// <summary>
        /// Returns the first element with the given tag whose attributes match name/value pairs
        /// given alternately in keyValues, compared case-insensitively. With keys ("path", "x.dll",
        /// "extra"), Length is 3, so only i = 0 runs and the unpaired key is ignored. A null
        /// attribute matches only a null value.
        /// </summary>
        private ConfigurationElement FindElement(ConfigurationElementCollection collection, string elementTagName, params string[] keyValues)
        {
            foreach (ConfigurationElement element in collection)
            {
                if (String.Equals(element.ElementTagName, elementTagName, StringComparison.OrdinalIgnoreCase))
                {
                    bool matches = true;

                    for (int i = 0; i < keyValues.Length - 1; i += 2)
                    {
                        object o = element.GetAttributeValue(keyValues[i]);
                        string value = null;
                        if (o != null)
                        {
                            value = o.ToString();
                        }

                        if (!String.Equals(value, keyValues[i + 1], StringComparison.OrdinalIgnoreCase))
                        {
                            matches = false;
                            break;
                        }
                    }
                    if (matches)
                    {
                        return element;
                    }
                }
            }
            return null;
        }
        
        public bool checkDefaultDocument(string App, string defDoc)
        {
            bool vFlagPath = false;
            // Reads the application's own defaultDocument list, so /App must already exist under
            // DefaultSite.
            ConfigurationElementCollection col = this.DefaultSite.Applications["/" + App].GetWebConfiguration().GetSection("system.webServer/defaultDocument").GetCollection("files");
            foreach (ConfigurationElement element in col)
            {
                // Uses an exact, case-sensitive comparison, and the flag stays true once any entry
                // matches.
                vFlagPath = vFlagPath || Equals(element.Attributes["value"].Value, defDoc);
            }
            if (vFlagPath == false)
            {
                ConfigurationElement addElement = col.CreateElement("add");
                addElement.Attributes["value"].Value = defDoc;
                // Inserting at index 0 puts this document ahead of the other entries in the list.
                col.AddAt(0, addElement);
            }

            return true;
        }
                
        public void StopApplicationPool(string poolName)
        {
            // Any exception is swallowed, so a missing or unstoppable pool never interrupts the
            // caller.
            try
            {
                ApplicationPool pool = this.IIS.ApplicationPools[poolName];            
                if (pool != null)
                {
                    pool.Stop();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Also returns true when no pool has that name. It returns false only when the lookup or
        /// Start throws.
        /// </summary>
        public bool StartApplicationPool(string poolName)
        {
            try
            {
                ApplicationPool pool = this.IIS.ApplicationPools[poolName];
                if (pool != null)
                {
                    pool.Start();
                }
                return true;
            }
            catch
            {
                return false;
            }
            
        }


        /// <summary>
        /// As with StopApplicationPool, a missing site or a failure is silently ignored.
        /// </summary>
        public void StopSite(string siteName)
        {
            try
            {
                Site site = this.IIS.Sites[siteName];
                if (site != null)
                {
                    site.Stop();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns true for a missing site too. It returns false only when an exception is caught.
        /// </summary>
        public bool StartSite(string siteName)
        {
            try
            {
                Site site = this.IIS.Sites[siteName];
                if (site != null)
                {
                    site.Start();
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Writes every pending edit from the create and check methods in one commit. None of those
        /// edits take effect before this call.
        /// </summary>
        public void SalvaConfiguracoes()
        {
            this.IIS.CommitChanges();
        }
    }
}
