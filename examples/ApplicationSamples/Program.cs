// Example caller of the application samples, 002's CSharp and 003's VB: logs a host on (ACT_DATABASE,
// ACT_USER), hands it to the class named by the first argument and runs the actions named by the
// others, each followed by its own arguments (operators by name).
// Usage: ApplicationSamples.exe CSharp|VB ACTION [ARGUMENT ...] [ACTION [ARGUMENT ...] ...]
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using Act.UI;
using Application.Samples;

internal static class Program
{
    [STAThread]
    private static void Main(string[] args)
    {
        var app = new ActApplication();
        app.LogOn(Environment.GetEnvironmentVariable("ACT_USER"));
        object sample = args[0] == "VB" ? new VB() : (object)new CSharp();
        Type type = sample.GetType();
        type.GetField("ACTAPP").SetValue(sample, app);
        type.GetField("ACTFM").SetValue(sample, app.ActFramework);
        EventInfo eventResult = type.GetEvent("EventResult");
        eventResult.AddEventHandler(sample, Delegate.CreateDelegate(eventResult.EventHandlerType,
            typeof(Program).GetMethod(nameof(PrintEventResult), BindingFlags.NonPublic | BindingFlags.Static)));

        for (int i = 1; i < args.Length;)
        {
            MethodInfo action = type.GetMethod(args[i++], BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
            object[] arguments = action.GetParameters()
                .Select(p => p.ParameterType.IsEnum ? Enum.Parse(p.ParameterType, args[i++]) : args[i++]).ToArray();
            object returned = action.Invoke(sample, arguments);
            Console.WriteLine(action.Name + " returned " +
                (returned is IEnumerable records ? "[" + string.Join(", ", records.Cast<object>()) + "]" : returned ?? "nothing"));
            Console.WriteLine("  host shows " + app.ViewStatus);
        }
        app.LogOff();
    }

    private static void PrintEventResult(object result) => Console.WriteLine("EventResult: " + result);
}
