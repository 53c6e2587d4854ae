/* Stand-in for hhctrl.ocx (the HTML Help viewer): shows nothing; HtmlHelpA appends
   "<help file><TAB><command>" to the file named by HHCTRL_LOG (default hhctrl.log in the current folder).
   Argument sizes follow the program's Declare (IntPtr, String, Integer, IntPtr) As IntPtr. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

intptr_t HtmlHelpA(intptr_t hwnd, const char *file, uint32_t command, uintptr_t data)
{
    const char *log = getenv("HHCTRL_LOG");
    FILE *f = fopen(log && *log ? log : "hhctrl.log", "a");
    if (f) {
        fprintf(f, "%s\t%u\n", file ? file : "", command);
        fclose(f);
    }
    return 0; /* no help window was made */
}
