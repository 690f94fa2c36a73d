/*
 * Drives myIIS_Server directly against a freshly reset applicationHost.config, then reads the
 * saved XML back. It checks the pool, the ISAPI restriction and the application under the site
 * that registering sse_novo.dll leaves there, attribute by attribute.
 */
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    public class IisTests
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so every test starts from a copy of
        /// applicationHost.start.config.
        /// </summary>
        public IisTests() { Folder.ResetIis(); }

        [Fact]
        public void NewDllBecomesPoolRestrictionAndApplicationOfTheSite()
        {
            var iis = new myIIS_Server();
            Assert.True(iis.checkDefaultSite("Sydavia_SSE"));
            Assert.True(iis.checkApplicationPool("pool_sydavia_sse_novo"));
            iis.StopApplicationPool("pool_sydavia_sse_novo");
            Assert.True(iis.checkISAPIRestriction("sse_novo.dll", "/srv/sse/sse_novo.dll"));
            Assert.NotNull(iis.checkNewApp("sse_novo", "/srv/sse"));
            iis.SalvaConfiguracoes();

            XDocument saved = Folder.Iis();
            XElement pool = saved.Descendants("applicationPools").Elements("add").Single(e => (string)e.Attribute("name") == "pool_sydavia_sse_novo");
            Assert.Equal("Integrated", (string)pool.Attribute("managedPipelineMode"));
            // An empty managedRuntimeVersion is IIS's way of saying the pool loads no managed
            // runtime.
            Assert.Equal("", (string)pool.Attribute("managedRuntimeVersion"));
            // 00:00:00 is a zero TimeSpan written invariantly; in IIS it turns idle shutdown off.
            Assert.Equal("00:00:00", (string)pool.Element("processModel").Attribute("idleTimeout"));
            XElement restriction = saved.Descendants("isapiCgiRestriction").Single();
            Assert.Equal("false", (string)restriction.Attribute("notListedIsapisAllowed"));
            Assert.Contains(restriction.Elements("add"), e => (string)e.Attribute("description") == "sse_novo.dll" && (string)e.Attribute("path") == "/srv/sse/sse_novo.dll" && (string)e.Attribute("allowed") == "true");
            // Single throws when the site or the /sse_novo application is missing or appears
            // twice, so this also checks that the application was added exactly once.
            XElement app = saved.Descendants("site").Single(s => (string)s.Attribute("name") == "Sydavia_SSE").Elements("application").Single(a => (string)a.Attribute("path") == "/sse_novo");
            Assert.Equal("pool_sydavia_sse_novo", (string)app.Attribute("applicationPool"));
            Assert.Equal("/srv/sse", (string)app.Element("virtualDirectory").Attribute("physicalPath"));
        }
    }
}
