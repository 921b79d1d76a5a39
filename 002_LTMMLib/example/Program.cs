using System;
using LTMMLib;

// A caller implements one of the library's interfaces and drives it through the interface, as a
// host does with the tuner object it is handed.
class RememberingTuner : IltmmTVTuner {
    public int Channel;
    int[] inputTypes = new int[4];

    public void SetChannel(int Channel, int VideoSubChannel, int AudioSubChannel) { this.Channel = Channel; }
    public void Logon(int hCurrentUser) { }
    public void Logout() { }
    public int AutoTune(int Channel) { SetChannel(Channel, -1, -1); return Channel; }
    public void StoreAutoTune() { }
    public void SetInputType(int Index, int InputType) { inputTypes[Index] = InputType; }
    public int GetInputType(int Index) { return inputTypes[Index]; }
}

static class Program {
    static void Main(string[] args) {
        IltmmTVTuner tuner = new RememberingTuner();
        tuner.SetInputType(0, 1);
        tuner.SetChannel(args.Length > 0 ? int.Parse(args[0]) : 5, -1, -1);
        Console.WriteLine("Tuned to channel " + ((RememberingTuner)tuner).Channel + " on input type " + tuner.GetInputType(0));
    }
}
