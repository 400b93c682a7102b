using System;
using System.IO;
using EASendMail;

// Prints the value of a key (a ':'-separated path) from a JSON file and, when that value is an
// array, each of its items.
// Usage: mono EASendMailExample.exe file.json error:message
class Program
{
	static int Main(string[] args)
	{
		if (args.Length != 2)
		{
			Console.Error.WriteLine("usage: EASendMailExample <file.json> <key>");
			return 2;
		}
		string value = SimpleJsonParser.GetJsonValue(File.ReadAllText(args[0]), args[1]);
		Console.WriteLine(args[1] + " = " + value);
		if (value.StartsWith("["))
		{
			foreach (string item in SimpleJsonParser.ParseArray(value))
				Console.WriteLine("  item: " + item);
		}
		return 0;
	}
}
