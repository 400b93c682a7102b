using EASendMail;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class SimpleJsonParserTests
	{
		[Test]
		public void ParseArrayKeepsStringsObjectsAndArraysWhole()
		{
			string[] items = SimpleJsonParser.ParseArray(" [\"a,b\", 12, {\"x\": [1, 2]}, [3, \"]\"], \"q\\\"x\"]\r\n");
			Assert.That(items, Is.EqualTo(new[] { "\"a,b\"", "12", "{\"x\": [1, 2]}", "[3, \"]\"]", "\"q\\\"x\"" }));
			Assert.That(SimpleJsonParser.ParseArray("[1 , \"b\" ,true ]"), Is.EqualTo(new[] { "1", "\"b\"", "true" }));
			Assert.That(SimpleJsonParser.ParseArray("[]"), Is.Empty);
			Assert.That(SimpleJsonParser.ParseArray("  "), Is.Empty);
		}

		[Test]
		public void GetJsonValueFollowsNestedKeys()
		{
			string json = "{\"error\": {\"code\": 401, \"message\": \"a: \\\"b\\\"\"}, \"Scope\": [\"x\", \"y\"]}";
			Assert.That(SimpleJsonParser.GetJsonValue(json, "error:message"), Is.EqualTo("\"a: \\\"b\\\"\""));
			Assert.That(SimpleJsonParser.GetJsonValue(json, "ERROR:code"), Is.EqualTo("401"));
			Assert.That(SimpleJsonParser.GetJsonValue(json, "scope"), Is.EqualTo("[\"x\", \"y\"]"));
		}

		[Test]
		public void GetJsonValueOfMissingKeyIsEmpty()
		{
			Assert.That(SimpleJsonParser.GetJsonValue("{\"a\": 1}", "b"), Is.EqualTo(""));
			Assert.That(SimpleJsonParser.GetJsonValue("{\"a\": 1}", "b:c"), Is.EqualTo(""));
			Assert.That(SimpleJsonParser.GetJsonValue("{\"a\": 1}", ":a"), Is.EqualTo(""));
		}
	}
}
