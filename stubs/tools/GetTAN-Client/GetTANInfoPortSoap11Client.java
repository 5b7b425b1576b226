// Stands in for GetTAN-Client.jar, the TAN web-service client that 016 (Check TAN) starts with
// `java -cp GetTAN-Client.jar com.tcs.dit.tanws.types.GetTANInfoPortSoap11Client <TAN> <time code>`.
// It looks the TAN up in GetTAN-Client.txt beside the jar (lines `TAN=name of the deductor`) and
// prints the reply on standard output, ending with the line `Error if any:<error or null>`.
package com.tcs.dit.tanws.types;

import java.io.File;
import java.nio.file.Files;

public class GetTANInfoPortSoap11Client {
    public static void main(String[] args) throws Exception {
        String error = null, name = null;
        if (args.length < 2 || !args[1].matches("[0-9.,E+-]+")) {
            error = "usage: <TAN> <time code>";
        } else {
            File jar = new File(GetTANInfoPortSoap11Client.class.getProtectionDomain().getCodeSource().getLocation().toURI());
            for (String line : Files.readAllLines(new File(jar.getParentFile(), "GetTAN-Client.txt").toPath())) {
                String[] kv = line.split("=", 2);
                if (kv.length == 2 && kv[0].trim().equalsIgnoreCase(args[0])) name = kv[1].trim();
            }
            if (name == null) error = "TAN " + args[0] + " not found";
        }
        // One write, so that a reader polling the output file sees all of the reply or none of it.
        String reply = name == null ? "" : "TAN : " + args[0].toUpperCase() + "\nName : " + name + "\n";
        System.out.print(reply + "Error if any:" + error + "\n");
        System.out.flush();
    }
}
