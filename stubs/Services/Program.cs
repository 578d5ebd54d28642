// Stand-ins for the outside services that the parts reach over the network, each on 127.0.0.1 in a file of its own.
using System;
using System.Threading.Tasks;

var services = new[] { LicenseService.Run(), CfdiService.Run() };
Console.WriteLine("listening");
await await Task.WhenAny(services);
