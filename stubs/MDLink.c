/* Stand-in for MDLink.arx, the product's native module, which is not on these machines.
 * It exports msgNet, the string table that MDMessages.GetMsg reads, and MDIMPORT, the
 * module's command, which the host stand-in runs by name. Importing an MD file into a
 * drawing is the native module's work, which this stand-in does not hold. */
#include <stdio.h>
#include <string.h>

struct message { int id; const char *text; };

static const struct message table[] = {
    {2000, "Export Pipe Network to MD SWS/FWS/MDX File"},
    {2001, "Preprocessed Data Report"},
    {2002, "Selected Network: "},
    {2003, "List of Branches and Parts to be Exported:"},
    {2004, "List of Parts NOT to be Exported:"},
    {2005, "File:"},
    {2006, "Country:"},
    {2007, "Export Pipe Network to MD File"},
    {2008, "MDX Files (*.mdx)|*.mdx|SWS Files (*.sws)|*.sws|FWS Files (*.fws)|*.fws"},
    {2009, "Select Pipe Network"},
    {2010, "Select network:"},
    {2011, "Pick closest point to start Stucture"},
    {2012, "Pick closest point to end Stucture"},
    {2013, "(Not selected)"},
    {2014, "(Selected)"},
    {2015, "Select a pipe or structure of the network:"},
    {2016, "The object must be a pipe or a structure."},
    {2017, "No pipe of this network is named like #.### (e.g. S1.000): nothing to export."},
    {2018, "Structure"},
    {2019, "Structure:"},
    {2020, "pipe(s) not exported:"},
    {2021, "structure(s) not exported:"},
    {2022, "Export finished."},
    {2032, "Branch"},
    {2033, "Pipe:"},
    {2100, "No path found from pipe"},
    {2101, "to pipe"},
    {2102, "This branch is not exported."},
    {2103, "Error writing the MDX file:"},
    {2104, "Error writing the SWS/FWS file:"},
    {2108, "Pick the start structure first."},
    {2109, "Pick the end structure first."},
};

/* Copies the text of id into the caller's 256-byte buffer, never past its end; an id that the
 * table lacks gives an empty string. Returns the length copied. */
int msgNet(char **output, int id)
{
    const size_t size = 256;
    size_t i, length = 0;
    char *buffer = *output;
    buffer[0] = '\0';
    for (i = 0; i < sizeof table / sizeof table[0]; i++) {
        if (table[i].id == id) {
            length = strlen(table[i].text);
            if (length > size - 1)
                length = size - 1;
            memcpy(buffer, table[i].text, length);
            buffer[length] = '\0';
            break;
        }
    }
    return (int)length;
}

void MDIMPORT(void)
{
    printf("\nMDIMPORT: importing an MD file is the work of the native module MDLink.arx, which this stand-in does not hold.\n");
    fflush(stdout);
}
