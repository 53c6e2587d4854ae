/* Stand-in for hhctrl.ocx (the HTML Help viewer): shows nothing; HtmlHelpA appends
   "<help file><TAB><command>" to the file named by HHCTRL_LOG (default hhctrl.log in the current folder).
   Argument sizes follow the program's Declare (Integer, String, Long, Long) As Long. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

int64_t HtmlHelpA(int32_t hwnd, const char *file, int64_t command, int64_t data)
{
    const char *log = getenv("HHCTRL_LOG");
    FILE *f = fopen(log && *log ? log : "hhctrl.log", "a");
    if (f) {
        fprintf(f, "%s\t%lld\n", file ? file : "", (long long)command);
        fclose(f);
    }
    return 0; /* no help window was made */
}
