#!/usr/bin/env python3
# Stands in for the LINE Pay / ticket bridge C:\CTK\CTK.EXE that bmCTK.ProcCTK starts
# (StartDoc "C:\CTK\CTK.EXE": under Mono the process C:/CTK/CTK.EXE, with that folder as its
# working folder). Copied there as CTK.EXE with its exec bit. It answers the one request in
# IN.txt and exits, as ProcCTK starts it anew for each payment.
#
# IN.txt (Big5, as bmBase.WriteText writes it): columns 1-4 the app id (LPAY), 5-12 the
# transaction type (PAYMENT), 13-16 "0000", then the request; for LPAY "item,amount,payment code".
# OUT.txt (read by bmCTK with Encoding.Default, UTF-8 under Mono): the same 12 columns, the
# result code in 13-16, then the message; for an approved LPAY "transaction id,pay info,card no".
#
# As a payment service stand-in it declines (result 1142) unless a file named APPROVE lies beside
# it, which a test writes; that file approves the next request only. An approval's transaction id
# is the amount (7 digits) followed by the payment code's last 12 characters.
import os

with open("IN.txt", encoding="cp950") as f:
    line = f.readline().rstrip("\r\n")
app, txn, request = line[0:4], line[4:12], line[16:]
fields = request.split(",")
if app == "LPAY" and len(fields) >= 3 and os.path.exists("APPROVE"):
    os.remove("APPROVE")
    reply = "0000%s,BALANCE," % (fields[1].strip().zfill(7) + fields[2].strip()[-12:])
else:
    reply = "1142付款未核准"
# Written whole under another name first, so the kiosk's poll never reads half a reply.
with open("OUT.tmp", "w", encoding="utf-8") as f:
    f.write(app + txn + reply + "\r\n")
os.replace("OUT.tmp", "OUT.txt")
