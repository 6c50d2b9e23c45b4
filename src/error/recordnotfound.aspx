<%@ Page Language="vb" %>
<!DOCTYPE html>
<html>
<head><title>Record not found</title></head>
<body>
    <p>The record you asked for was not found.</p>
</body>
</html>
