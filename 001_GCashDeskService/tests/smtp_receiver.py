"""Test helper: a local SMTP receiver on 127.0.0.1 (Python's standard smtpd) that writes each
message it receives, with its envelope, to a file of the folder it is given.
usage: python3 smtp_receiver.py <port> <folder>"""
import asyncore, itertools, os, smtpd, sys, warnings

warnings.simplefilter("ignore", DeprecationWarning)
port, folder = int(sys.argv[1]), sys.argv[2]
numbers = itertools.count(1)


class Receiver(smtpd.SMTPServer):
    def process_message(self, peer, mailfrom, rcpttos, data, **kwargs):
        name = os.path.join(folder, "%04d.eml" % next(numbers))
        with open(name + ".part", "wb") as f:
            f.write(("X-Envelope-From: %s\r\nX-Envelope-To: %s\r\n" % (mailfrom, ", ".join(rcpttos))).encode())
            f.write(data)
        os.rename(name + ".part", name)


os.makedirs(folder, exist_ok=True)
Receiver(("127.0.0.1", port), None, decode_data=False)
asyncore.loop()
