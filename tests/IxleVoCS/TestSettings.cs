// The tests that show WinForms dialogs draw text through Mono's libgdiplus and fontconfig, which
// crash the process when two threads draw at once: test classes run one after another.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
