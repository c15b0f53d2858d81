using System;
using System.ServiceModel;
using Obdeno.SCMClient.Data.SCMService;
using Obdeno.SCMClient.Data.views;

namespace ObdenoExample
{
    /// <summary>
    /// A dashboard chart that draws its data points as text bars on the console
    /// </summary>
    class ConsoleChart : IDashboardChart
    {
        public void ClearData() { Console.WriteLine("-- chart cleared --"); }

        public void AddDataPoint(string name, double value)
        {
            Console.WriteLine("{0,-10} {1,6} {2}", name, value, new string('#', (int)value));
        }

        public void SetWarning(string warningMessage) { Console.WriteLine("warning: " + warningMessage); }
    }

    static class Program
    {
        static void Main(string[] args)
        {
            // A presenter fills the chart through the view interface only.
            IDashboardChart chart = new ConsoleChart();
            chart.ClearData();
            chart.AddDataPoint("Areas", 3);
            chart.AddDataPoint("Files", 12);
            chart.SetWarning("2 files expire this week");

            // The client side of the service: a channel for the contract, not opened, no server called.
            string url = args.Length > 0 ? args[0] : "http://127.0.0.1:8080/SCMService.svc";
            using (var factory = new ChannelFactory<ISCMService>(new BasicHttpBinding(), new EndpointAddress(url)))
            {
                ISCMService service = factory.CreateChannel();
                Console.WriteLine("ISCMService channel at {0} ({1} operations)",
                    factory.Endpoint.Address.Uri, factory.Endpoint.Contract.Operations.Count);
                ((IClientChannel)service).Abort();
            }
        }
    }
}
