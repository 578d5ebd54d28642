// Stand-ins for the outside services, each on 127.0.0.1 in its own file: to add one, add its Run() line below.
Task[] services =
{
    SmtpReceiver.Run(),
    SendGridReceiver.Run(),
    CfdiService.Run(),
    LicenseService.Run(),
};
foreach (var service in services) if (service.IsFaulted) await service;
Console.WriteLine("listening");
await await Task.WhenAny(services);
