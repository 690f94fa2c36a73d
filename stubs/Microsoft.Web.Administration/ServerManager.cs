// Stand-in for IIS's configuration library (Microsoft.Web.Administration), which no package
// registry serves and whose host, IIS, these machines lack. It holds only the members that
// srvAutoUpdateSSE calls. The configuration lives in applicationHost.config, in IIS's own layout,
// in the program's folder: read when a ServerManager is made (empty when the file is
// missing) and written by CommitChanges. Start() and Stop() of a pool or a site write that
// object's state attribute into the file at once, leaving other pending changes pending.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Web.Administration
{
    public enum ManagedPipelineMode { Integrated = 0, Classic = 1 }

    public class ServerManager : IDisposable
    {
        // The program's folder, as Application.StartupPath gives it: under mono-service the
        // AppDomain's base folder is not the program's.
        internal readonly string FilePath = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Environment.GetCommandLineArgs()[0])), "applicationHost.config");
        internal readonly XDocument Document;

        public ServerManager()
        {
            Document = File.Exists(FilePath) ? XDocument.Load(FilePath) : new XDocument(new XElement("configuration"));
        }

        internal XElement Host { get { return ConfigurationElement.Path(Document.Root, "system.applicationHost"); } }

        public SiteCollection Sites { get { return new SiteCollection(this, ConfigurationElement.Path(Host, "sites")); } }

        public ApplicationPoolCollection ApplicationPools { get { return new ApplicationPoolCollection(this, ConfigurationElement.Path(Host, "applicationPools")); } }

        public Configuration GetApplicationHostConfiguration() { return new Configuration(Document.Root); }

        /// <summary>
        /// Sections come from a location element in applicationHost.config, made when absent,
        /// whereas the library reads the web.config files that apply to the site.
        /// </summary>
        public Configuration GetWebConfiguration(string siteName) { return Location(siteName); }

        internal Configuration Location(string path)
        {
            XElement location = Document.Root.Elements("location").FirstOrDefault(l => Same((string)l.Attribute("path"), path));
            if (location == null) Document.Root.Add(location = new XElement("location", new XAttribute("path", path)));
            return new Configuration(location);
        }

        public void CommitChanges() { Document.Save(FilePath); }

        // Holds no file open: the file is read whole when made and written whole on commit.
        public void Dispose() { }

        // Writes one object's state into the file as it stands on disk, as IIS does at once.
        internal void WriteState(XElement collection, XElement element, string state)
        {
            string name = (string)element.Attribute("name");
            XDocument onDisk = File.Exists(FilePath) ? XDocument.Load(FilePath) : null;
            XElement saved = onDisk == null ? null : onDisk.Root.Element("system.applicationHost")?.Element(collection.Name)?
                .Elements(element.Name).FirstOrDefault(e => Same((string)e.Attribute("name"), name));
            if (saved == null) throw new InvalidOperationException("The object '" + name + "' is not in the saved configuration.");
            saved.SetAttributeValue("state", state);
            element.SetAttributeValue("state", state);
            onDisk.Save(FilePath);
        }

        internal static bool Same(string a, string b) { return String.Equals(a, b, StringComparison.OrdinalIgnoreCase); }
    }

    public class Configuration
    {
        private readonly XElement root;
        internal Configuration(XElement root) { this.root = root; }

        public ConfigurationSection GetSection(string sectionPath)
        {
            // Any section path is made on demand, where the library throws for a section its
            // schema does not define.
            return new ConfigurationSection(ConfigurationElement.Path(root, sectionPath.Split('/')));
        }
    }

    public class ConfigurationElement
    {
        internal readonly XElement Element;
        internal ConfigurationElement(XElement element) { Element = element; }

        public string ElementTagName { get { return Element.Name.LocalName; } }

        public ConfigurationAttributeCollection Attributes { get { return new ConfigurationAttributeCollection(Element); } }

        public object GetAttributeValue(string attributeName) { return Attributes[attributeName].Value; }

        internal void Set(string name, object value) { Attributes[name].Value = value; }

        internal string Get(string name) { return (string)Attributes[name].Value; }

        // The child element at that path under parent, made when it is not there yet.
        internal static XElement Path(XElement parent, params string[] names)
        {
            foreach (string name in names)
            {
                XElement child = parent.Element(name);
                if (child == null) parent.Add(child = new XElement(name));
                parent = child;
            }
            return parent;
        }
    }

    public class ConfigurationAttributeCollection
    {
        private readonly XElement element;
        internal ConfigurationAttributeCollection(XElement element) { this.element = element; }

        public ConfigurationAttribute this[string attributeName] { get { return new ConfigurationAttribute(element, attributeName); } }
    }

    public class ConfigurationAttribute
    {
        private readonly XElement element;
        private readonly string name;

        internal ConfigurationAttribute(XElement element, string name)
        {
            this.element = element;
            this.name = name;
        }

        private XAttribute Found
        {
            get { return element.Attributes().FirstOrDefault(a => ServerManager.Same(a.Name.LocalName, name)); }
        }

        // Values are kept as the text the file holds: booleans as true/false, the rest invariantly.
        public object Value
        {
            // Gives the attribute's text, or null when it is absent. The library returns typed
            // values, and the schema default for an attribute that is not set.
            get { XAttribute a = Found; return a == null ? null : a.Value; }
            set
            {
                // Any attribute name is accepted and written here, unlike the library, which
                // checks names against the IIS schema and throws for unknown ones.
                string text = value is bool ? ((bool)value ? "true" : "false") : Convert.ToString(value, CultureInfo.InvariantCulture);
                XAttribute a = Found;
                if (a != null) a.Value = text;
                else element.SetAttributeValue(Char.ToLowerInvariant(name[0]) + name.Substring(1), text);
            }
        }
    }

    public class ConfigurationSection : ConfigurationElement
    {
        internal ConfigurationSection(XElement element) : base(element) { }

        public ConfigurationElementCollection GetCollection() { return new ConfigurationElementCollection(Element); }

        public ConfigurationElementCollection GetCollection(string collectionName) { return new ConfigurationElementCollection(Path(Element, collectionName)); }
    }

    public class ConfigurationElementCollection : ConfigurationElement, IEnumerable<ConfigurationElement>
    {
        internal ConfigurationElementCollection(XElement element) : base(element) { }

        public ConfigurationElement CreateElement(string elementTagName) { return new ConfigurationElement(new XElement(elementTagName)); }

        public ConfigurationElement Add(ConfigurationElement element) { Element.Add(element.Element); return element; }

        public ConfigurationElement AddAt(int index, ConfigurationElement element)
        {
            XElement before = Element.Elements().ElementAtOrDefault(index);
            if (before == null) Element.Add(element.Element); else before.AddBeforeSelf(element.Element);
            return element;
        }

        public IEnumerator<ConfigurationElement> GetEnumerator()
        {
            // Every child element is yielded, clear and remove entries included. The library
            // yields only the collection's resulting items.
            return Element.Elements().Select(e => new ConfigurationElement(e)).ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class ApplicationPoolCollection : IEnumerable<ApplicationPool>
    {
        private readonly ServerManager server;
        private readonly XElement element;

        internal ApplicationPoolCollection(ServerManager server, XElement element)
        {
            this.server = server;
            this.element = element;
        }

        public ApplicationPool this[string name]
        {
            get { return this.FirstOrDefault(p => ServerManager.Same(p.Name, name)); }
        }

        public ApplicationPool Add(string name)
        {
            XElement pool = new XElement("add", new XAttribute("name", name));
            element.Add(pool);
            return new ApplicationPool(server, element, pool);
        }

        public IEnumerator<ApplicationPool> GetEnumerator()
        {
            return element.Elements("add").Select(e => new ApplicationPool(server, element, e)).ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    // A pool or a site: named, and started or stopped at once.
    public abstract class StartableElement : ConfigurationElement
    {
        internal readonly ServerManager Server;
        private readonly XElement collection;

        internal StartableElement(ServerManager server, XElement collection, XElement element) : base(element)
        {
            Server = server;
            this.collection = collection;
        }

        public string Name { get { return Get("name"); } }

        /// <summary>
        /// Start and Stop return nothing here, unlike the library's, which return the resulting
        /// ObjectState.
        /// </summary>
        public void Start() { Server.WriteState(collection, Element, "Started"); }

        public void Stop() { Server.WriteState(collection, Element, "Stopped"); }
    }

    public class ApplicationPool : StartableElement
    {
        internal ApplicationPool(ServerManager server, XElement collection, XElement element) : base(server, collection, element) { }

        public ManagedPipelineMode ManagedPipelineMode { set { Set("managedPipelineMode", value); } }

        public string ManagedRuntimeVersion { set { Set("managedRuntimeVersion", value); } }

        public bool Enable32BitAppOnWin64 { set { Set("enable32BitAppOnWin64", value); } }

        public ApplicationPoolRecycling Recycling { get { return new ApplicationPoolRecycling(Path(Element, "recycling")); } }

        public ApplicationPoolProcessModel ProcessModel { get { return new ApplicationPoolProcessModel(Path(Element, "processModel")); } }
    }

    public class ApplicationPoolRecycling : ConfigurationElement
    {
        internal ApplicationPoolRecycling(XElement element) : base(element) { }

        public bool DisallowOverlappingRotation { set { Set("disallowOverlappingRotation", value); } }

        public bool DisallowRotationOnConfigChange { set { Set("disallowRotationOnConfigChange", value); } }

        public ApplicationPoolPeriodicRestart PeriodicRestart { get { return new ApplicationPoolPeriodicRestart(Path(Element, "periodicRestart")); } }
    }

    public class ApplicationPoolPeriodicRestart : ConfigurationElement
    {
        internal ApplicationPoolPeriodicRestart(XElement element) : base(element) { }

        public TimeSpan Time { set { Set("time", value); } }
    }

    public class ApplicationPoolProcessModel : ConfigurationElement
    {
        internal ApplicationPoolProcessModel(XElement element) : base(element) { }

        public bool LoadUserProfile { set { Set("loadUserProfile", value); } }

        public TimeSpan IdleTimeout { set { Set("idleTimeout", value); } }
    }

    public class SiteCollection
    {
        private readonly ServerManager server;
        private readonly XElement element;

        internal SiteCollection(ServerManager server, XElement element)
        {
            this.server = server;
            this.element = element;
        }

        public Site this[string name]
        {
            get
            {
                XElement site = element.Elements("site").FirstOrDefault(e => ServerManager.Same((string)e.Attribute("name"), name));
                return site == null ? null : new Site(server, element, site);
            }
        }

        public Site Add(string name, string bindingProtocol, string bindingInformation, string physicalPath)
        {
            int id = element.Elements("site").Select(e => (int?)e.Attribute("id") ?? 0).DefaultIfEmpty(0).Max() + 1;
            XElement site = new XElement("site", new XAttribute("name", name), new XAttribute("id", id),
                new XElement("bindings", new XElement("binding", new XAttribute("protocol", bindingProtocol), new XAttribute("bindingInformation", bindingInformation))));
            element.Add(site);
            Site added = new Site(server, element, site);
            added.Applications.Add("/", physicalPath);
            return added;
        }
    }

    public class Site : StartableElement
    {
        internal Site(ServerManager server, XElement collection, XElement element) : base(server, collection, element) { }

        public ApplicationCollection Applications { get { return new ApplicationCollection(this); } }
    }

    public class ApplicationCollection
    {
        private readonly Site site;
        internal ApplicationCollection(Site site) { this.site = site; }

        public Application this[string path]
        {
            get
            {
                XElement app = site.Element.Elements("application").FirstOrDefault(e => ServerManager.Same((string)e.Attribute("path"), path));
                return app == null ? null : new Application(site, app);
            }
        }

        public Application Add(string path, string physicalPath)
        {
            XElement app = new XElement("application", new XAttribute("path", path),
                new XElement("virtualDirectory", new XAttribute("path", "/"), new XAttribute("physicalPath", physicalPath)));
            XElement last = site.Element.Elements("application").LastOrDefault();
            if (last == null) site.Element.AddFirst(app); else last.AddAfterSelf(app);
            return new Application(site, app);
        }
    }

    public class Application : ConfigurationElement
    {
        private readonly Site site;
        internal Application(Site site, XElement element) : base(element) { this.site = site; }

        public string ApplicationPoolName { set { Set("applicationPool", value); } }

        public VirtualDirectoryCollection VirtualDirectories { get { return new VirtualDirectoryCollection(Element); } }

        public Configuration GetWebConfiguration()
        {
            string path = Get("path");
            return site.Server.Location(site.Name + (path == "/" ? "" : path));
        }
    }

    public class VirtualDirectoryCollection
    {
        private readonly XElement element;
        internal VirtualDirectoryCollection(XElement element) { this.element = element; }

        public VirtualDirectory this[int index] { get { return new VirtualDirectory(element.Elements("virtualDirectory").ElementAt(index)); } }
    }

    public class VirtualDirectory : ConfigurationElement
    {
        internal VirtualDirectory(XElement element) : base(element) { }

        public string UserName { set { Set("userName", value); } }

        public string Password { set { Set("password", value); } }
    }
}
