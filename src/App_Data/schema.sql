CREATE TABLE SystemSettings (UserAcceptancePolicy text, CSSStyling text);
CREATE TABLE UAPAcceptances (UserName text NOT NULL, AcceptedDate timestamp NOT NULL);
INSERT INTO SystemSettings VALUES (
  '<p>By using this system you agree to keep every password you see confidential and to use it only for your work.</p>',
  '.title { color: #1f4e79; }');
