// Stand-in for the release-information server that the About dialog's Check Latest Version asks
// (the maker's server cannot be had here). It listens on 127.0.0.1 and answers every GET with the
// release that its command line names, in the lines AboutRendaLio.ButtonCheck_Click reads:
// CurrentVersion=, ReleaseDate= and Notes=, each further argument one more line of the notes.
//
//   dotnet run --project stubs/ReleaseServer.csproj -- PORT VERSION RELEASEDATE [NOTE...]
using System.Net;
using System.Text;

if (args.Length < 3 || !int.TryParse(args[0], out int port))
{
    Console.Error.WriteLine("usage: ReleaseServer PORT VERSION RELEASEDATE [NOTE...]");
    return 2;
}

string release = "CurrentVersion=" + args[1] + "\n"
    + "ReleaseDate=" + args[2] + "\n"
    + "Notes=" + string.Join("\n", args.Skip(3)) + "\n";
byte[] body = Encoding.UTF8.GetBytes(release);

var listener = new HttpListener();
listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
listener.Start();
Console.WriteLine("Release " + args[1] + " on http://127.0.0.1:" + port + "/");

while (true)
{
    HttpListenerContext context = listener.GetContext();
    Console.WriteLine(context.Request.HttpMethod + " " + context.Request.RawUrl);
    HttpListenerResponse response = context.Response;
    if (context.Request.HttpMethod == "GET")
    {
        response.ContentType = "text/plain; charset=utf-8";
        response.ContentLength64 = body.Length;
        response.OutputStream.Write(body);
    }
    else
        response.StatusCode = (int)HttpStatusCode.MethodNotAllowed;
    response.Close();
}
