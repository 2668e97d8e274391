using System;
using System.IO;
using System.Net;
using System.Text;

namespace Dynamic_Pricing
{
    /// <summary>
    /// Sends a price request to the dynamic pricing API and hands back its reply.
    /// </summary>
    public class DynamicPricingMethods
    {
        /// <summary>
        /// POSTs the request JSON unchanged to the end point and returns the reply body.
        /// Returns "GATEWAYTIMEOUT" when the call times out or the gateway answers 504, and
        /// "GATEWAYUNREACHABLE" when no end point is given, it can't be reached or it answers
        /// another error.
        /// </summary>
        public static string getPriceForLineItems(string inputJson, string endPoint)
        {
            if (String.IsNullOrEmpty(endPoint))
                return "GATEWAYUNREACHABLE";

            try
            {
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(endPoint);
                request.Method = "POST";
                request.ContentType = "application/json";

                byte[] body = Encoding.UTF8.GetBytes(inputJson);
                request.ContentLength = body.Length;

                using (Stream requestStream = request.GetRequestStream())
                    requestStream.Write(body, 0, body.Length);

                using (WebResponse response = request.GetResponse())
                using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                    return reader.ReadToEnd();
            }
            catch (WebException exc)
            {
                HttpWebResponse errorResponse = exc.Response as HttpWebResponse;

                if (exc.Status == WebExceptionStatus.Timeout
                    || (errorResponse != null && errorResponse.StatusCode == HttpStatusCode.GatewayTimeout))
                    return "GATEWAYTIMEOUT";

                return "GATEWAYUNREACHABLE";
            }
            catch (Exception)
            {
                return "GATEWAYUNREACHABLE";
            }
        }
    }
}
