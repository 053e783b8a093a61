// Stands in for Flurl.Http.Xml: PostXmlAsync, an XmlSerializer body posted through Flurl.Http 3.
using System.IO;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Serialization;

namespace Flurl.Http.Xml
{
    public static class XmlExtensions
    {
        /// <summary>POSTs data serialized with XmlSerializer as text/xml to url.</summary>
        public static Task<IFlurlResponse> PostXmlAsync(this string url, object data)
        {
            var serializer = new XmlSerializer(data.GetType());
            string xml;
            using (var writer = new Utf8StringWriter())
            {
                serializer.Serialize(writer, data);
                xml = writer.ToString();
            }
            return url.WithHeader("Content-Type", "text/xml; charset=utf-8").PostStringAsync(xml);
        }

        private sealed class Utf8StringWriter : StringWriter
        {
            public override Encoding Encoding { get { return Encoding.UTF8; } }
        }
    }
}
