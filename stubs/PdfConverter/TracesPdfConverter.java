// Stand-in for the converter jar TRACES-PDF-CONVERTERV1.3L.jar that WizardTraces16.MyExtract runs as
// "java -jar TRACES-PDF-CONVERTERV1.3L.jar <zip> <password> <folder>". It opens the password-protected
// Form 16A zip with zip4j, reads its "^"-separated text file (header: field 14 TAN, 15 year, 26 and 27
// the period's first and last dates as YYYYMMDD; SP lines: field 1 PAN, field 2 name) and writes with
// pdfbox one plain Form 16A PDF per PAN into the folder, named PAN_Qn_YYYY-YY.pdf.
import java.io.BufferedReader;
import java.io.File;
import java.io.InputStreamReader;
import java.nio.charset.StandardCharsets;
import java.util.ArrayList;
import java.util.LinkedHashMap;
import java.util.List;
import java.util.Map;
import net.lingala.zip4j.ZipFile;
import net.lingala.zip4j.model.FileHeader;
import org.apache.pdfbox.pdmodel.PDDocument;
import org.apache.pdfbox.pdmodel.PDPage;
import org.apache.pdfbox.pdmodel.edit.PDPageContentStream;
import org.apache.pdfbox.pdmodel.font.PDType1Font;

public class TracesPdfConverter {
    public static void main(String[] args) throws Exception {
        if (args.length != 3) {
            System.err.println("usage: java -jar TRACES-PDF-CONVERTERV1.3L.jar <zip> <password> <folder>");
            System.exit(2);
        }
        // The caller builds its paths in Windows' way: "\" is a separator here.
        String zipPath = args[0].replace('\\', '/');
        File folder = new File(args[2].replace('\\', '/'));
        folder.mkdirs();

        List<String> lines = readTextFile(new ZipFile(zipPath, args[1].toCharArray()));
        String[] header = lines.get(0).split("\\^", -1);
        String tan = header[14], year = header[15];
        String quarter = quarter(header[26].substring(4, 6), header[27].substring(4, 6));
        int y = Integer.parseInt(year.trim());
        String finYear = y + "-" + String.valueOf(y + 1).substring(2);

        Map<String, List<String[]>> byPan = new LinkedHashMap<>();
        for (String line : lines) {
            String[] f = line.split("\\^", -1);
            if (f.length > 2 && f[0].equals("SP")) {
                byPan.computeIfAbsent(f[1], k -> new ArrayList<>()).add(f);
            }
        }
        for (Map.Entry<String, List<String[]>> e : byPan.entrySet()) {
            File pdf = new File(folder, e.getKey() + "_" + quarter + "_" + finYear + ".pdf");
            writePdf(pdf, tan, year, quarter, e.getValue());
            System.out.println(pdf.getPath());
        }
    }

    // The first file in the zip is the text file, as the caller reads it.
    static List<String> readTextFile(ZipFile zip) throws Exception {
        for (FileHeader h : zip.getFileHeaders()) {
            if (h.isDirectory()) continue;
            List<String> lines = new ArrayList<>();
            try (BufferedReader r = new BufferedReader(new InputStreamReader(zip.getInputStream(h), StandardCharsets.ISO_8859_1))) {
                for (String s; (s = r.readLine()) != null; ) lines.add(s);
            }
            return lines;
        }
        throw new IllegalArgumentException("The zip holds no file");
    }

    static String quarter(String from, String to) {
        if (from.equals("04") && to.equals("06")) return "Q1";
        if (from.equals("07") && to.equals("09")) return "Q2";
        if (from.equals("10") && to.equals("12")) return "Q3";
        if (from.equals("01") && to.equals("03")) return "Q4";
        return "";
    }

    static void writePdf(File file, String tan, String year, String quarter, List<String[]> rows) throws Exception {
        List<String> text = new ArrayList<>();
        text.add("FORM NO. 16A");
        text.add("TAN of the deductor: " + tan);
        text.add("Year: " + year + "   Quarter: " + quarter);
        text.add("PAN of the deductee: " + rows.get(0)[1]);
        text.add("Name of the deductee: " + rows.get(0)[2]);
        for (String[] f : rows) {
            text.add("");
            for (int i = 0; i < f.length; i++) {
                if (!f[i].isEmpty()) text.add("Field " + i + ": " + f[i]);
            }
        }
        PDDocument doc = new PDDocument();
        try {
            PDPageContentStream cs = null;
            float top = 0, yPos = 0;
            for (String s : text) {
                if (cs == null || yPos < 50) {
                    if (cs != null) { cs.endText(); cs.close(); }
                    PDPage page = new PDPage(PDPage.PAGE_SIZE_A4);
                    doc.addPage(page);
                    top = page.getMediaBox().getHeight() - 50;
                    cs = new PDPageContentStream(doc, page);
                    cs.beginText();
                    cs.setFont(PDType1Font.HELVETICA, 11);
                    cs.moveTextPositionByAmount(50, top);
                    yPos = top;
                }
                cs.drawString(s.length() > 95 ? s.substring(0, 95) : s);
                cs.moveTextPositionByAmount(0, -15);
                yPos -= 15;
            }
            cs.endText();
            cs.close();
            doc.save(file.getPath());
        } finally {
            doc.close();
        }
    }
}
